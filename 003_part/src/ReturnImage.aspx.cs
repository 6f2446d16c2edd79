using System;
using System.ComponentModel;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

/// <summary>
/// Summary description for ReturnImage.
/// </summary>
public class ReturnImage : System.Web.UI.Page
{
	
	private void Page_Load(object sender, System.EventArgs e)
	{
		string strName = Request["Name"].ToString();

		Response.ClearContent();

		//No graph in the session, as after it expired: the image is not found
		if(Session[strName] == null)
		{
			Response.StatusCode = 404;
			return;
		}
		
		Response.ContentType = (string) Session[strName + "Type"];
		
		//Write out the binary image
		Response.BinaryWrite((byte[]) Session[strName] );

	}

	#region Web Form Designer generated code
	override protected void OnInit(EventArgs e)
	{
		//
		// CODEGEN: This call is required by the ASP.NET Web Form Designer.
		//
		InitializeComponent();
		base.OnInit(e);
	}
		
	/// <summary>
	/// Required method for Designer support - do not modify
	/// the contents of this method with the code editor.
	/// </summary>
	private void InitializeComponent()
	{    
		this.Load += new System.EventHandler(this.Page_Load);
	}
	#endregion
}
