' Stand-in for the FCKeditor rich-text editor control (FredCK.FCKeditorV2.FCKeditor), which no registry
' serves: its Value is shown in a plain textarea and read back from the post.
Imports System.Collections.Specialized
Imports System.Web.UI

Namespace FredCK.FCKeditorV2

    Public Class FCKeditor
        Inherits Control
        Implements IPostBackDataHandler

        Public Property Value As String = ""

        Public Function LoadPostData(ByVal postDataKey As String, ByVal postCollection As NameValueCollection) As Boolean Implements IPostBackDataHandler.LoadPostData
            Value = postCollection(postDataKey)
            Return False
        End Function

        Public Sub RaisePostDataChangedEvent() Implements IPostBackDataHandler.RaisePostDataChangedEvent
        End Sub

        Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
            writer.Write("<textarea name=""" & UniqueID & """ id=""" & ClientID & """ rows=""20"" cols=""90"">" & HttpUtility.HtmlEncode(Value) & "</textarea>")
        End Sub
    End Class

End Namespace
