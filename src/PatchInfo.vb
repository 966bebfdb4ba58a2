''' <summary>
''' Holds one patch's version, URL and name as plain strings set one at a time. The getters declare
''' no return type, so they return Object, which callers concatenate or assign as strings.
''' </summary>
Public Class PatchInfo
    Private version As String
    Private url As String
    Private name As String

    Public Sub New()

    End Sub

    Public Sub setVersion(ByVal version As String)
        Me.version = version
        Return
    End Sub
    Public Sub setUrl(ByVal url As String)
        Me.url = url
        Return
    End Sub
    Public Sub setName(ByVal name As String)
        Me.name = name
        Return
    End Sub

    Public Function getVersion()
        Return version
    End Function
    Public Function getUrl()
        Return url
    End Function
    Public Function getName()
        Return name
    End Function
End Class
