Namespace My.Resources
    ''' <summary>
    ''' The library's resources. akimlogo is akimlogo.png, embedded by XLS.vbproj; the file shipped
    ''' is a blank 276 x 85 placeholder.
    ''' </summary>
    Friend Class Resource1
        Friend Shared ReadOnly Property akimlogo As System.Drawing.Bitmap
            Get
                Return New System.Drawing.Bitmap(GetType(Resource1).Assembly.GetManifestResourceStream("akimlogo.png"))
            End Get
        End Property
    End Class
End Namespace
