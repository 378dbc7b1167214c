Namespace My.Resources
    Friend Module Resources
        Private _resourceManager As Global.System.Resources.ResourceManager

        Friend ReadOnly Property ResourceManager() As Global.System.Resources.ResourceManager
            Get
                If _resourceManager Is Nothing Then
                    _resourceManager = New Global.System.Resources.ResourceManager("CamSapIFace.Resources", GetType(Resources).Assembly)
                End If
                Return _resourceManager
            End Get
        End Property

        Friend ReadOnly Property frmMain_Text() As String
            Get
                Return ResourceManager.GetString("frmMain_Text")
            End Get
        End Property

        Friend ReadOnly Property Msg_Sht_Update() As String
            Get
                Return ResourceManager.GetString("Msg_Sht_Update")
            End Get
        End Property

        Friend ReadOnly Property Msg_Machine_Update() As String
            Get
                Return ResourceManager.GetString("Msg_Machine_Update")
            End Get
        End Property

        Friend ReadOnly Property Msg_Ord_Update() As String
            Get
                Return ResourceManager.GetString("Msg_Ord_Update")
            End Get
        End Property
    End Module
End Namespace
