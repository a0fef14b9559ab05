' Provides named colors as shared Integer properties; each one is settable at run time, so a
' change is seen by every later reader.
Imports edu.obrelia.zalbemex.multicorp.flow
Namespace Global.edu.obrelia.zalbemex

#Region "Color"
''' <summary>
''' Class Color
''' </summary>
''' <remarks></remarks>
''' 
Public Class Color
    ''' <summary>
    ''' The hex literal sets the top bit of 32, so the stored Integer is negative; code reading it
    ''' must treat it as a bit pattern.
    ''' </summary>
    Public Shared Property Crimson As Integer = &HFFDC143C
    Public Shared Property YellowGreen As Integer = &HFF9ACD32
    Public Shared Property MediumPurple As Integer = &HFF9370DB
    Public Shared Property DarkSlateGray As Integer = &HFF2F4F4F

End Class
#End Region
End Namespace
