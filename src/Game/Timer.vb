' A single shared clock whose CurrentTime is set from outside. Delayed telegrams compare their
' DispatchTime against it.
Namespace Game
   Public Class Timer

      Private Shared _Instance As New Timer

      Public Shared ReadOnly Property Instance As Timer
         Get
            Return _Instance
         End Get
      End Property

      Public Property CurrentTime As Double

   End Class
End Namespace
