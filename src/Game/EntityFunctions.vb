' Turns entity ids and message codes into display text, with fallback text for any value not
' matched. For example, em_Miner gives "Miner Bob".
Namespace Game

Public Module EntityFunctions
	Function GetNameOfEntity(n As Integer) As String
		Select Case n
			Case EntityType.em_Miner
				Return "Miner Bob"
			Case EntityType.em_Wife
				Return "Elsa"
		End Select
		Return "UNKNOWN!"
	End Function

	Function GetMessage(n As Integer) As String
		Select Case n
			Case messageType.Msg_HiHoneyImHome
				Return "HiHoneyImHome"
			Case messageType.Msg_StewReady
				Return "StewReady"
		End Select
		Return "Not recognized!"
	End Function
End Module
End Namespace
