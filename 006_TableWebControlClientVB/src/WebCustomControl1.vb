Namespace WebControlLibrary1

    ''' <summary>
    ''' A table whose every cell posts the page back when clicked; the postback raises
    ''' TableCellClicked with that cell's row and column, counted from 1.
    ''' </summary>
    Public Class WebCustomControl1
        Inherits WebControl
        Implements IPostBackEventHandler

        Public Event TableCellClicked(ByVal Row As Integer, ByVal Column As Integer)

        Protected Overrides Sub Render(ByVal output As HtmlTextWriter)
            output.AddAttribute(HtmlTextWriterAttribute.Border, "1")
            output.RenderBeginTag(HtmlTextWriterTag.Table)
            For row As Integer = 1 To 3
                output.RenderBeginTag(HtmlTextWriterTag.Tr)
                For column As Integer = 1 To 3
                    ' The argument names the cell, so the postback can tell which one was clicked.
                    output.AddAttribute(HtmlTextWriterAttribute.Onclick, _
                        Page.ClientScript.GetPostBackEventReference(Me, row & "," & column))
                    output.RenderBeginTag(HtmlTextWriterTag.Td)
                    output.Write("Row " & row & ", column " & column)
                    output.RenderEndTag()
                Next
                output.RenderEndTag()
            Next
            output.RenderEndTag()
        End Sub

        Public Sub RaisePostBackEvent(ByVal eventArgument As String) Implements IPostBackEventHandler.RaisePostBackEvent
            Dim cell() As String = eventArgument.Split(","c)
            RaiseEvent TableCellClicked(CInt(cell(0)), CInt(cell(1)))
        End Sub

    End Class

End Namespace
