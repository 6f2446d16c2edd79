<%@ Page Language="C#" AutoEventWireup="false" Inherits="LineGraphSample11.WebForm1" %>
<%@ Register TagPrefix="ralnorix" Namespace="Ralnorix.LineGraph" Assembly="RalnorixLineGraph" %>
<!DOCTYPE html>
<html>
<head>
    <title>LineGraph sample</title>
</head>
<body>
    <form id="Form1" method="post" runat="server">
        <table>
            <tr>
                <td><asp:Label ID="Label3" runat="server" AssociatedControlID="TextBoxTitle">Title</asp:Label></td>
                <td><asp:TextBox ID="TextBoxTitle" runat="server">Line graph sample</asp:TextBox></td>
                <td rowspan="12"><asp:Image ID="Image1" runat="server" Width="400px" Height="300px" AlternateText="Graph" /></td>
            </tr>
            <tr>
                <td><asp:Label ID="Label4" runat="server" AssociatedControlID="TextBoxH">Horizontal caption</asp:Label></td>
                <td><asp:TextBox ID="TextBoxH" runat="server">X axis</asp:TextBox></td>
            </tr>
            <tr>
                <td><asp:Label ID="Label5" runat="server" AssociatedControlID="TextBoxV">Vertical caption</asp:Label></td>
                <td><asp:TextBox ID="TextBoxV" runat="server">Y axis</asp:TextBox></td>
            </tr>
            <tr>
                <td><asp:Label ID="Label6" runat="server" AssociatedControlID="TextBackColor">Back colour</asp:Label></td>
                <td><asp:TextBox ID="TextBackColor" runat="server">White</asp:TextBox></td>
            </tr>
            <tr>
                <td><asp:Label ID="Label7" runat="server" AssociatedControlID="TextGraphColor">Graph colour</asp:Label></td>
                <td><asp:TextBox ID="TextGraphColor" runat="server">Beige</asp:TextBox></td>
            </tr>
            <tr>
                <td><asp:Label ID="Label8" runat="server" AssociatedControlID="TextBoxMajor">Major ticks</asp:Label></td>
                <td><asp:TextBox ID="TextBoxMajor" runat="server">5</asp:TextBox></td>
            </tr>
            <tr>
                <td><asp:Label ID="Label9" runat="server" AssociatedControlID="TextBoxMinor">Minor ticks</asp:Label></td>
                <td><asp:TextBox ID="TextBoxMinor" runat="server">1</asp:TextBox></td>
            </tr>
            <tr>
                <td><asp:Label ID="Label10" runat="server" AssociatedControlID="TextBoxLines">Lines</asp:Label></td>
                <td><asp:TextBox ID="TextBoxLines" runat="server">3</asp:TextBox></td>
            </tr>
            <tr>
                <td><asp:Label ID="Label11" runat="server" AssociatedControlID="TextBoxPoints">Points per line</asp:Label></td>
                <td><asp:TextBox ID="TextBoxPoints" runat="server">10</asp:TextBox></td>
            </tr>
            <tr>
                <td>X values</td>
                <td>
                    <asp:DropDownList ID="DropDownX" runat="server">
                        <asp:ListItem>Number</asp:ListItem>
                        <asp:ListItem>Year</asp:ListItem>
                        <asp:ListItem>Month</asp:ListItem>
                        <asp:ListItem>Time</asp:ListItem>
                    </asp:DropDownList>
                </td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:CheckBox ID="CheckBoxLine" runat="server" Text="Line graph" Checked="true" />
                    <asp:CheckBox ID="CheckBoxPNG" runat="server" Text="PNG image" />
                    <asp:CheckBox ID="CheckBoxBox" runat="server" Text="Box axis" />
                </td>
            </tr>
            <tr>
                <td colspan="2">
                    <asp:Button ID="Button1" runat="server" Text="Random data" />
                    <asp:Button ID="Button2" runat="server" Text="Data from XMLFile1.xml" />
                </td>
            </tr>
            <tr>
                <td><asp:Label ID="Label12" runat="server" AssociatedControlID="TextBox1">About</asp:Label></td>
                <td colspan="2"><asp:TextBox ID="TextBox1" runat="server" TextMode="MultiLine" ReadOnly="true" Rows="2" Columns="60">Random data draws the lines and points asked for above; the other button reads the Position table of XMLFile1.xml.</asp:TextBox></td>
            </tr>
        </table>
        <ralnorix:LineGraph ID="LineGraph1" runat="server" />
    </form>
</body>
</html>
