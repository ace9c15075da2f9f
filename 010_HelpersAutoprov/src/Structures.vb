''' <summary>
''' A scheme with its parameter sets, as Profiles.GetAllProfiles builds them from the schemes and
''' params tables.
''' </summary>
Public Class Structures

    Public Class Scheme
        Public GUID As String = ""

        Public Sub New()
        End Sub

        Public Sub New(ByVal drScheme As DataRow)
            GUID = HelpersBrileVia.Common.NotNullValue(drScheme("GUID"), GetType(String))
        End Sub
    End Class

    Public Class AutoprovProfile
        ''' <summary>
        ''' The ParamsType of the params rows that hold a profile's values and its skip list.
        ''' </summary>
        Public Enum ValuesType
            GroupParams = AutoprovConsts.ParamsTypes.tParams
            DefaultValues = AutoprovConsts.ParamsTypes.tInstallation
        End Enum

        Public Scheme As New Scheme
        Public DefaultValues As New List(Of PhoneParams.AprParam)
        Public SkipList As New List(Of PhoneParams.AprParam)

        Public Sub New()
        End Sub

        Public Sub New(ByVal drScheme As DataRow, ByVal defaultValues As String, ByVal skipList As String)
            Scheme = New Scheme(drScheme)
            Me.DefaultValues = PhoneParams.StringToAprParams(defaultValues)
            Me.SkipList = PhoneParams.StringToAprParams(skipList)
        End Sub
    End Class

End Class
