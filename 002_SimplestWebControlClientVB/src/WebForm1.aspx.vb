Imports SimplestWebControlVB

Public Class WebForm1
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' The field name must match the ID of the control in the page markup, or ASP.NET leaves it
    ''' unassigned.
    ''' </summary>
    Protected WithEvents SimplestWebControlCtrlVB1 As SimplestWebControlCtrlVB

#Region " Web Form Designer Generated Code "

    'This call is required by the Web Form Designer.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()

    End Sub

    ''' <summary>
    ''' Bound to the Init event by its Handles clause, so it runs whatever its name; the
    ''' InitializeComponent it calls has an empty body.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Init
        'CODEGEN: This method call is required by the Web Form Designer
        'Do not modify it using the code editor.
        InitializeComponent()
    End Sub

#End Region

End Class
