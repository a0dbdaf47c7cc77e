Public Class WebForm1
    Inherits System.Web.UI.Page

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub
    ''' <summary>
    ''' ASP.NET fills this field with the label whose ID matches; only the cell-click handler
    ''' changes its text.
    ''' </summary>
    Protected WithEvents Label1 As System.Web.UI.WebControls.Label
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

    ''' <summary>
    ''' Sets nothing; on a postback it runs before the cell-click handler.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Put user code to initialize the page here
    End Sub

    Protected WithEvents WebCustomControl11 As WebControlLibrary1.WebCustomControl1

    ''' <summary>
    ''' The Handles clause binds this to TableCellClicked through the WithEvents field.
    ''' </summary>
    Private Sub WebCustomControl11_TableCellClicked(ByVal Row As Integer, ByVal Column As Integer) Handles WebCustomControl11.TableCellClicked
        ' Row 2, column 3 gives "User clicked table cell, row 2, column 3"; the values print
        ' unchanged.
        Label1.Text = "User clicked table cell, row " & Row.ToString & _
        ", column " & Column.ToString()
    End Sub

End Class
