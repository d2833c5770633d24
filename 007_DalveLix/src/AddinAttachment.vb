''' <summary>
''' What ItemSend keeps of an attachment, or of the body written out as one, between saving it to
''' the temp folder and attaching its encrypted or plain copy again.
''' </summary>
Friend Class AddinAttachment
    Public Type As Outlook.OlAttachmentType
    Public DisplayName As String
    Public FileName As String
    Public Index As Integer
    Public PathName As String
    Public Position As Integer
End Class
