using System;
using System.Collections;
using System.ComponentModel;
using System.Data;
using System.Drawing;
using System.Web;
using System.Web.SessionState;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;

/// <summary>
/// Summary description for Form1.
/// </summary>
public class WebForm1 : System.Web.UI.Page
{
	protected System.Web.UI.WebControls.Label Label5;
	protected System.Web.UI.WebControls.Label Label11;
	protected System.Web.UI.WebControls.TextBox TextGraphColor;
	protected System.Web.UI.WebControls.TextBox TextBackColor;
	protected System.Web.UI.WebControls.TextBox TextBoxH;
	protected System.Web.UI.WebControls.TextBox TextBoxLines;
	protected System.Web.UI.WebControls.Label Label12;
	protected System.Web.UI.WebControls.Label Label3;
	protected System.Web.UI.WebControls.Label Label4;
	protected System.Web.UI.WebControls.TextBox TextBox1;
	protected System.Web.UI.WebControls.Label Label6;
	protected System.Web.UI.WebControls.TextBox TextBoxTitle;
	protected System.Web.UI.WebControls.TextBox TextBoxPoints;
	protected System.Web.UI.WebControls.Label Label7;
	protected System.Web.UI.WebControls.TextBox TextBoxV;
	protected System.Web.UI.WebControls.DropDownList DropDownX;
	protected System.Web.UI.WebControls.CheckBox CheckBoxBox;
	protected System.Web.UI.WebControls.CheckBox CheckBoxLine;
	protected System.Web.UI.WebControls.CheckBox CheckBoxPNG;
	protected System.Web.UI.WebControls.TextBox TextBoxMinor;
	protected System.Web.UI.WebControls.TextBox TextBoxMajor;
	protected System.Web.UI.WebControls.Label Label8;
	protected System.Web.UI.WebControls.Label Label9;
	protected System.Web.UI.WebControls.Label Label10;
	protected System.Web.UI.WebControls.Image Image1;
	protected System.Web.UI.WebControls.Button Button1;
	protected Ralnorix.LineGraph.LineGraph LineGraph1;
	protected System.Web.UI.WebControls.Button Button2;

	private void Page_Load(object sender, System.EventArgs e)
	{

	}

	#region Web Form Designer generated code
	override protected void OnInit(System.EventArgs e)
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
		this.Button2.Click += new System.EventHandler(this.Button2_Click);
		this.Button1.Click += new System.EventHandler(this.Button1_Click);
		this.Load += new System.EventHandler(this.Page_Load);
	}
	#endregion

	private void Button1_Click(object sender, System.EventArgs e)
	{
		ArrayList arrX = new ArrayList();

		ArrayList arrY = new ArrayList();
		int i;
		int j;
		int intLines;
		int intPoints;
		
		Random r = new Random();
		
		//Set the size, title and axis captions
		LineGraph1.ImageWidth = Convert.ToInt32(Image1.Width.Value);
		LineGraph1.ImageHeight = Convert.ToInt32(Image1.Height.Value);
		LineGraph1.TitleCaption = TextBoxTitle.Text;
		LineGraph1.XAxisCaption = TextBoxH.Text;
		LineGraph1.YAxisCaption = TextBoxV.Text;

		//Colors
		try 
		{
			LineGraph1.BackColor = System.Drawing.Color.FromName(TextBackColor.Text);
			if(!LineGraph1.BackColor.IsKnownColor)
				LineGraph1.BackColor = System.Drawing.Color.White;
		}
		catch 
		{
			LineGraph1.BackColor = System.Drawing.Color.White;
		}
		
		try 
		{
			LineGraph1.ForeColor = System.Drawing.Color.FromName(TextGraphColor.Text);
			if(!LineGraph1.ForeColor.IsKnownColor)
				LineGraph1.ForeColor = System.Drawing.Color.White;
		}
		catch 
		{
			LineGraph1.ForeColor = System.Drawing.Color.White;
		}

		//Set axis color depending on graph color
		if(LineGraph1.BackColor.GetBrightness() < .4 )
			LineGraph1.AxisColor = System.Drawing.Color.White;
		else
			LineGraph1.AxisColor = System.Drawing.Color.Black;
			
		//Check cb settings
		if(CheckBoxLine.Checked)
			LineGraph1.GraphType = Ralnorix.LineGraph.LineGraph.GraphTypes.Line;
		else
			LineGraph1.GraphType = Ralnorix.LineGraph.LineGraph.GraphTypes.ScatterPlot;

		if(CheckBoxPNG.Checked)
			LineGraph1.ImageFormat = Ralnorix.LineGraph.LineGraph.ImageFormats.PNG;
		else
			LineGraph1.ImageFormat = Ralnorix.LineGraph.LineGraph.ImageFormats.GIF;
		
		LineGraph1.UseBoxAxis = CheckBoxBox.Checked;

		try 
		{
			LineGraph1.MajorTicksXAxis = Convert.ToInt32(TextBoxMajor.Text);
		}
		catch 
		{
			LineGraph1.MajorTicksXAxis = 5;
		}

		try 
		{
			LineGraph1.MajorTicksYAxis = Convert.ToInt32(TextBoxMajor.Text);
		}
		catch 
		{
			LineGraph1.MajorTicksYAxis = 5;
		}

		try 
		{
			LineGraph1.MinorTicksXAxis = Convert.ToInt32(TextBoxMinor.Text);
		}
		catch 
		{
			LineGraph1.MinorTicksXAxis = 1;
		}

		try 
		{
			LineGraph1.MinorTicksYAxis = Convert.ToInt32(TextBoxMinor.Text);
		}
		catch 
		{
			LineGraph1.MinorTicksYAxis = 1;
		}

				
		TextBoxMajor.Text = LineGraph1.MajorTicksXAxis.ToString();
		TextBoxMinor.Text = LineGraph1.MinorTicksXAxis.ToString();

		try 
		{
			intLines = Convert.ToInt32(TextBoxLines.Text);
		}
		catch 
		{
			intLines = 1;
		}

		if(intLines<0)
			intLines = 1;

		try 
		{
			intPoints = Convert.ToInt32(TextBoxPoints.Text);
		}
		catch 
		{
			intPoints = 10;
		}
			
		if(intPoints<2)
			intPoints = 2;

		for(i=1; i<=intLines; i++)
		{
			for(j=1; j<=intPoints; j++)
			{
				//Create Random Points
				switch(DropDownX.SelectedIndex)
				{
					case 0:
						//Integer
						arrX.Add(r.Next(-10, 100));
						break;
					case 1:
						//Date showing year
						arrX.Add(new DateTime(r.Next(1900, 2010), 1, 1));
						break;
					case 2:
						//Date showing month
						arrX.Add(new DateTime(2003, r.Next(1,13), 1));
						break;
					case 3:
						//Time
						arrX.Add(new DateTime(2003, 1, 1, r.Next(0, 24), r.Next(0, 60), 0));
						break;
				}

				arrY.Add(r.Next(-10, 100));
				
				
			}
			LineGraph1.AddPointSet(arrX, arrY);
			arrX.Clear();
			arrY.Clear();
		}
		LineGraph1.CreateGraphSessionVariable("RandomGraph");
		Image1.ImageUrl = "ReturnImage.aspx?Name=RandomGraph";

		
	}

	private void Button2_Click(object sender, System.EventArgs e)
	{
		System.Data.DataSet MyDS = new System.Data.DataSet();

		int intLines;
		int intPoints;
		
		//Set the size, title and axis captions
		LineGraph1.ImageWidth = (int) Image1.Width.Value;
		LineGraph1.ImageHeight = (int) Image1.Height.Value;
		LineGraph1.TitleCaption = TextBoxTitle.Text;
		LineGraph1.XAxisCaption = TextBoxH.Text;
		LineGraph1.YAxisCaption = TextBoxV.Text;

		//Colors
		try 
		{
			LineGraph1.BackColor = System.Drawing.Color.FromName(TextBackColor.Text);
			if(!LineGraph1.BackColor.IsKnownColor)
				LineGraph1.BackColor = System.Drawing.Color.White;
		}
		catch 
		{
			LineGraph1.BackColor = System.Drawing.Color.White;
		}
		
		try 
		{
			LineGraph1.ForeColor = System.Drawing.Color.FromName(TextGraphColor.Text);
			if(!LineGraph1.ForeColor.IsKnownColor)
				LineGraph1.ForeColor = System.Drawing.Color.White;
		}
		catch 
		{
			LineGraph1.ForeColor = System.Drawing.Color.White;
		}

		//Set axis color depending on graph color
		if(LineGraph1.BackColor.GetBrightness() < .4 )
			LineGraph1.AxisColor = System.Drawing.Color.White;
		else
			LineGraph1.AxisColor = System.Drawing.Color.Black;
			
		//Check cb settings
		if(CheckBoxLine.Checked)
			LineGraph1.GraphType = Ralnorix.LineGraph.LineGraph.GraphTypes.Line;
		else
			LineGraph1.GraphType = Ralnorix.LineGraph.LineGraph.GraphTypes.ScatterPlot;

		if(CheckBoxPNG.Checked)
			LineGraph1.ImageFormat = Ralnorix.LineGraph.LineGraph.ImageFormats.PNG;
		else
			LineGraph1.ImageFormat = Ralnorix.LineGraph.LineGraph.ImageFormats.GIF;
		
		LineGraph1.UseBoxAxis = CheckBoxBox.Checked;

		try 
		{
			LineGraph1.MajorTicksXAxis = Convert.ToInt32(TextBoxMajor.Text);
		}
		catch 
		{
			LineGraph1.MajorTicksXAxis = 5;
		}

		try 
		{
			LineGraph1.MajorTicksYAxis = Convert.ToInt32(TextBoxMajor.Text);
		}
		catch 
		{
			LineGraph1.MajorTicksYAxis = 5;
		}

		try 
		{
			LineGraph1.MinorTicksXAxis = Convert.ToInt32(TextBoxMinor.Text);
		}
		catch 
		{
			LineGraph1.MinorTicksXAxis = 1;
		}

		try 
		{
			LineGraph1.MinorTicksYAxis = Convert.ToInt32(TextBoxMinor.Text);
		}
		catch 
		{
			LineGraph1.MinorTicksYAxis = 1;
		}

				
		TextBoxMajor.Text = LineGraph1.MajorTicksXAxis.ToString();
		TextBoxMinor.Text = LineGraph1.MinorTicksXAxis.ToString();

		try 
		{
			intLines = Convert.ToInt32(TextBoxLines.Text);
		}
		catch 
		{
			intLines = 1;
		}

		if(intLines<0)
			intLines = 1;

		try 
		{
			intPoints = Convert.ToInt32(TextBoxPoints.Text);
		}
		catch 
		{
			intPoints = 10;
		}
			
		if(intPoints<2)
			intPoints = 2;


		/* 
		   You can load your own Dataset here.  Just replace the next 
		   line and build a data set 
		   
		   From a data base, from a file that you generated or from the 
		   sample file provided for this demo
		*/
		MyDS.ReadXml(this.Page.MapPath(".") + "\\XMLFile1.xml");


		LineGraph1.DataSource = MyDS;
		/* 
			The LineGraph requires that the data set contain units with an X 
			and a Y unit.  In this sample program we are retriving the set 
			of X and Y points as a set called "Position" 
		*/
		LineGraph1.DataMember = "Position";
		
		//This element tells the LineGraph where to find it's X data
		switch(DropDownX.SelectedIndex)
		{
			case 0:
				//The X points in the data set are in a column named "X"
				LineGraph1.DataFieldX = "X";
				break;
			case 1:
			case 2:
				//The Date points in the data set are in a column named "Date"
				LineGraph1.DataFieldX = "Date";
				break;
			case 3:
				//The Time points in the data set are in a column named "Time"
				LineGraph1.DataFieldX = "Time";
				break;
		}

		//The Y points in the data set are in a column named "Y"
		LineGraph1.DataFieldY = "Y";
		
		//This routine connects the data from the dataset to the 
		//X and Y point arrays used by the graph
		LineGraph1.DataBind();

		LineGraph1.CreateGraphSessionVariable("DataSetGraph");
		Image1.ImageUrl = "ReturnImage.aspx?Name=DataSetGraph";
	}

}
