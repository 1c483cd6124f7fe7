''' <summary>
''' The buildings whose doors stand in the map's "Doors" group. The doors hold the values 0 to 3;
''' None marks no building.
''' </summary>
Public Enum LocationType
    Shack
    Goldmine
    Bank
    Saloon
    None
End Enum

''' <summary>
''' The direction a key asks for, or that a sprite faces.
''' </summary>
Public Enum GameKeys
    Null
    Up
    Down
    Left
    Right
End Enum

Namespace Game
    ''' <summary>
    ''' Entity IDs: MainForm creates the miner with ID 0 and the wife with ID 1.
    ''' </summary>
    Public Enum EntityType
        em_Miner = 0
        em_Wife = 1
    End Enum

    Public Enum messageType
        Msg_HiHoneyImHome = 0
        Msg_StewReady = 1
    End Enum
End Namespace
