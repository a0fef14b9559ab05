Namespace My.Resources
    ''' <summary>
    ''' The licence part's resources. No licence key is made: FREECORP_LICENSE is empty.
    ''' REGISTRATION_SERVER (probed before registering) and UPDATE_SERVER (the update download) point
    ''' at this machine. The original images and icon are not part of the project: each is a blank
    ''' placeholder.
    ''' </summary>
    Friend Module Resources
        Friend ReadOnly Property FREECORP_ID As String = "5b0c2e57-8d3f-4a61-9c7e-2f4d8a1b6e30"
        Friend ReadOnly Property FREECORP_LICENSE As String = ""
        Friend ReadOnly Property REGISTRATION_SERVER As String = "http://127.0.0.1:8765/"
        Friend ReadOnly Property UPDATE_SERVER As String = "http://127.0.0.1:8765/release_external/setup.exe"
        Friend ReadOnly Property TERMS_AND_CONDITIONS As String = "The terms and conditions are not part of this copy of the program."

        Friend ReadOnly Property freecorp2_logo_small_icon As System.Drawing.Icon =
            System.Drawing.Icon.FromHandle(New System.Drawing.Bitmap(32, 32).GetHicon())
        Friend ReadOnly Property checkmark_nobackground As System.Drawing.Bitmap = New System.Drawing.Bitmap(65, 64)
        Friend ReadOnly Property ZALBEMEX_Seal As System.Drawing.Bitmap = New System.Drawing.Bitmap(88, 92)
    End Module
End Namespace
