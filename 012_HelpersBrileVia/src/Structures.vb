''' <summary>
''' Holds plain data classes with public fields: Agent describes a logged-in user or customer, and
''' SMTP carries mail server settings. Agent's parameterised constructors fill the fields directly.
''' They turn a semicolon-separated rights string into a list only for agent types above SuperAdmin,
''' so administrators get an empty Rights list.
''' </summary>
Public Module Structures

    Public Class Agent
        Public GUID As String
        Public AgentType As AgentType
        Public AgentLevel As AgentLevel
        Public Name As String
        Public Rights As ArrayList
        Public Schemes As ArrayList
        Public Email As String
        Public LastLogin As Date

        Public CustomerReferrer As String
        Public CustomerNumber As Integer
        Public CustomerCompany As String
        Public CustomerLanguage As Language

        ''' <summary>
        ''' Leaves every field at its default, so Rights and Schemes stay Nothing until the caller
        ''' sets them.
        ''' </summary>
        Public Sub New()
        End Sub

        ''' <summary>
        ''' Schemes is not assigned here and stays Nothing, and AgentLevel stays NotSet. Name joins
        ''' first and last name with one space, so "First" and "Last" become "First Last".
        ''' </summary>
        Public Sub New(ByVal aGUID As String, ByVal aAgentType As AgentType, ByVal aRights As String, ByVal aFirstname As String, ByVal aLastname As String, ByVal aEmail As String, ByVal aLastLogin As Date, ByVal aCustomerReferrer As String, ByVal aCustomerNumber As Integer, ByVal aCustomerCompany As String, ByVal aCustomerLanguage As Language)
            GUID = aGUID
            AgentType = aAgentType
            Rights = New ArrayList
            Name = String.Format("{0} {1}", aFirstname, aLastname)
            Email = aEmail
            LastLogin = aLastLogin

            CustomerReferrer = aCustomerReferrer
            CustomerNumber = aCustomerNumber
            CustomerCompany = aCustomerCompany
            CustomerLanguage = aCustomerLanguage

            If aAgentType > AgentType.SuperAdmin Then
                Rights = Common.StringToArrayList(aRights, ";", GetType(Integer))
            End If
        End Sub

        ''' <summary>
        ''' Only this constructor also parses schemes, as strings rather than integers. The customer
        ''' fields and AgentLevel keep their defaults.
        ''' </summary>
        Public Sub New(ByVal aGUID As String, ByVal aAgentType As AgentType, ByVal aRights As String, ByVal aSchemes As String, ByVal aFirstname As String, ByVal aLastname As String, ByVal aEmail As String, ByVal aLastLogin As Date)
            GUID = aGUID
            AgentType = aAgentType
            Rights = New ArrayList
            Schemes = New ArrayList
            Name = String.Format("{0} {1}", aFirstname, aLastname)
            Email = aEmail
            LastLogin = aLastLogin

            ' Both lists start empty, so SuperAdmin and RealSuperAdmin keep empty Rights and
            ' Schemes whatever strings are passed.
            If aAgentType > AgentType.SuperAdmin Then
                Rights = Common.StringToArrayList(aRights, ";", GetType(Integer))
                Schemes = Common.StringToArrayList(aSchemes, ";", GetType(String))
            End If
        End Sub

        ''' <summary>
        ''' Matches the first constructor plus AgentLevel, but here Schemes is created empty and is
        ''' not filled from input.
        ''' </summary>
        Public Sub New(ByVal aGUID As String, ByVal aAgentType As AgentType, ByVal aAgentLevel As AgentLevel, ByVal aRights As String, ByVal aFirstname As String, ByVal aLastname As String, ByVal aEmail As String, ByVal aLastLogin As Date, ByVal aCustomerReferrer As String, ByVal aCustomerNumber As Integer, ByVal aCustomerCompany As String, ByVal aCustomerLanguage As Language)
            GUID = aGUID
            AgentType = aAgentType
            AgentLevel = aAgentLevel
            Rights = New ArrayList
            Schemes = New ArrayList
            Name = String.Format("{0} {1}", aFirstname, aLastname)
            Email = aEmail
            LastLogin = aLastLogin

            CustomerReferrer = aCustomerReferrer
            CustomerNumber = aCustomerNumber
            CustomerCompany = aCustomerCompany
            CustomerLanguage = aCustomerLanguage

            If aAgentType > AgentType.SuperAdmin Then
                Rights = Common.StringToArrayList(aRights, ";", GetType(Integer))
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Carries mail sender settings as plain public fields with no validation.
    ''' </summary>
    Public Class SMTP
        Public Host As String
        Public Username As String
        Public Password As String
        Public EMail As String
        Public Name As String

        ''' <summary>
        ''' Gives a default instance empty strings rather than Nothing in each field.
        ''' </summary>
        Public Sub New()
            Host = ""
            Username = ""
            Password = ""
            EMail = ""
            Name = ""
        End Sub

        Public Sub New(ByVal _host As String, ByVal _username As String, ByVal _password As String, ByVal _email As String, ByVal _name As String)
            Host = _host
            Username = _username
            Password = _password
            EMail = _email
            Name = _name
        End Sub
    End Class

End Module
