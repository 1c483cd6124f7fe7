''' <summary>
''' Empty class with one shared instance, created the first time Instance is read.
''' </summary>
Friend NotInheritable Class World
    Private Shared _Instance As World

    Public Shared ReadOnly Property Instance As World
        Get
            If _Instance Is Nothing Then _Instance = New World()
            Return _Instance
        End Get
    End Property

    Private Sub New()
    End Sub
End Class
