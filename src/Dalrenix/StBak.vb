''' <summary>
''' Holds one run's results: a timestamp, three Boolean flags and two error strings, all set by the
''' constructor and writable afterwards.
''' </summary>
Public Class StBak
    Public Property St As Boolean
    Public Property StZip As Boolean
    Public Property FchHrsExe As DateTime
    Public Property Err As String
    Public Property StCopA As Boolean
    Public Property ErrCopA As String


    ''' <summary>
    ''' Timestamp comes first, unlike the property order; omitted error strings default to empty.
    ''' </summary>
    Public Sub New(FchHrsExe As DateTime, St As Boolean, StZip As Boolean, StCopA As Boolean, Optional Err As String = "", Optional ErrCopA As String = "")
        Me.St = St
        Me.StZip = StZip
        Me.StCopA = StCopA
        Me.FchHrsExe = FchHrsExe
        Me.Err = Err
        Me.ErrCopA = ErrCopA
    End Sub
End Class
