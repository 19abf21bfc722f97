Namespace Images
    ' The picture of each tool type, embedded in the exe as "<type>.png" (00.png to 09.png).
    Public Class ImageManager
        Default Public ReadOnly Property Item(ByVal key As String) As Image
            Get
                Dim Stream As IO.Stream = GetType(ImageManager).Assembly.GetManifestResourceStream(key & ".png")
                If Stream Is Nothing Then Return Nothing
                Return Image.FromStream(Stream)
            End Get
        End Property
    End Class
End Namespace
