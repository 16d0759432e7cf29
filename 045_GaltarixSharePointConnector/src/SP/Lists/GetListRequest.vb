' Defines the unwrapped request message for the SharePoint Lists GetList call, whose single body
' member is written as a GetList element in the SharePoint SOAP namespace.
Option Strict On
Option Explicit On


Namespace SP.Lists
    
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.MessageContractAttribute(IsWrapped:=false),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
    Public Class GetListRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Name:="GetList", [Namespace]:="http://schemas.microsoft.com/sharepoint/soap/", Order:=0)>  _
        Public Body As GetListRequestBody
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Keeps the given Body by reference, so later changes to that object appear in the
        ''' request.
        ''' </summary>
        Public Sub New(ByVal Body As GetListRequestBody)
            MyBase.New
            Me.Body = Body
        End Sub
    End Class
End Namespace
