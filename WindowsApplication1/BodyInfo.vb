''' <summary>
''' Groups a tag name, a file's name and that file's raw bytes as one value.
''' </summary>
Structure bodyInfo
    Public tagName As String
    Public fileName As String
    Public fileData As Byte()

End Structure
