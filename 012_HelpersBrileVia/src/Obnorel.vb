''' <summary>
''' Agent ranks that PageRights compares with Structures.Agent.AgentType (Enums.AgentType values):
''' agents ranked below Administrator pass every rights check.
''' </summary>
Public Class Obnorel
    Public Enum AgentType
        Administrator = Enums.AgentType.Agent
    End Enum
End Class
