''' <summary>
''' One release-notes entry. The version and header may be Nothing until Repository validates them.
''' </summary>
Public Class UpdateInfo

    Private version As String
    Private header As String
    Private debbugContentsList As ArrayList = New ArrayList
    Private changeRequestContentsList As ArrayList = New ArrayList

    Sub New(ByVal version As String)
        Me.version = version
    End Sub

    Public Sub setHeader(ByVal header As String)
        Me.header = header
    End Sub

    Public Sub addDebbugContentsList(ByVal content As String)
        debbugContentsList.Add(content)
    End Sub

    Public Sub addChangeRequestContentsList(ByVal content As String)
        changeRequestContentsList.Add(content)
    End Sub

    ''' <summary>
    ''' The getters have no declared type, so callers convert their results late-bound.
    ''' </summary>
    Public Function getVersion()
        Return version
    End Function

    Public Function getHeader()
        Return header
    End Function

    Public Function getDebuggContents() As ArrayList
        Return debbugContentsList
    End Function

    Public Function getChangeRequestContents() As ArrayList
        Return changeRequestContentsList
    End Function

End Class

''' <summary>
''' Sorts in descending order, so the greater version comes first. Versions compare part by part as numbers.
''' </summary>
Public Class UpdateInfoComparer
    Implements IComparer
    Public Function Compare(ByVal left As Object, ByVal right As Object) As Integer Implements IComparer.Compare
        If New Version(CType(left, UpdateInfo).getVersion()) > New Version(CType(right, UpdateInfo).getVersion()) Then
            Return -1
        ElseIf New Version(CType(left, UpdateInfo).getVersion()) < New Version(CType(right, UpdateInfo).getVersion()) Then
            Return 1
        End If
        Return 0
    End Function
End Class
