''' <summary>
''' Creates a folder along with any missing parents, or deletes a folder and all its contents when
''' it exists.
''' </summary>
Module MOD_DOWNLOAD
    Sub MakeFolderRPT(tf As String)
        System.IO.Directory.CreateDirectory(tf)
    End Sub

    Public Sub DeleteFileDES(tf As String)
        If System.IO.Directory.Exists(tf) = True Then
            System.IO.Directory.Delete(tf, True)
        End If
    End Sub

End Module
