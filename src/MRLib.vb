Imports Microsoft.WindowsMobile.DirectX.Direct3D

Module MRLib

    ''' <summary>
    ''' Writes the resource image to a stream in the given format and loads from it a texture of
    ''' width x height.
    ''' </summary>
    Function Load_Texture_Stream(ByVal MRDevice As Device, ByVal img As Image, ByVal width As Integer, ByVal height As Integer, ByVal format As Imaging.ImageFormat) As Texture
        Using ms As New IO.MemoryStream
            img.Save(ms, format)
            ms.Position = 0
            Return New Texture(MRDevice, ms, width, height)
        End Using
    End Function

    ''' <summary>
    ''' The folder that holds the program.
    ''' </summary>
    Function GetAPP_Path() As String
        Return IO.Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
    End Function

End Module
