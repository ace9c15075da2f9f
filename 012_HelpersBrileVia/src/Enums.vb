''' <summary>
''' Groups the named constants shared across the helpers. Several enums give one value two or three
''' names, so stored numbers, not names, are what matter, and Enum.ToString on an aliased value may
''' return either name.
''' </summary>
Public Module Enums

    ''' <summary>
    ''' The numeric order is relied on: Structures.Agent parses rights only when the type is above
    ''' SuperAdmin, which selects Agent and SupportTicketCustomer.
    ''' </summary>
    Public Enum AgentType
        RealSuperAdmin = 0
        SuperAdmin = 1
        Agent = 2
        SupportTicketCustomer = 5
        ''' <summary>
        ''' Aliases share values, so megaAdmin and superAdminLocal are both 1 and cannot be told
        ''' apart at run time.
        ''' </summary>
        superAdminGlobal = RealSuperAdmin
        superAdminLocal = SuperAdmin
        megaAdmin = SuperAdmin
    End Enum

    Public Enum AgentLevel
        NotSet = 0
        Viewer = 1
        Member = 3
        Manager = 5
        TeamLeader = 7
        Supervisor = 9
    End Enum

    Public Enum CheckInputType
        numeric = 0
        alphaNumeric = 1
        lowerAlphaNumeric = 2
        upperAlphaNumeric = 3
        password = 4
        licid = 5
        e5PurchaseId = 6
        email = 7
        phone = 8
        gcmClientST = 9
        [Integer] = numeric
        AlphaNumericUpper_Lower = alphaNumeric
        AlphaNumericLower = lowerAlphaNumeric
        AlphaNumericUpper = upperAlphaNumeric
        PhoneNumber = phone
        ''' <summary>
        ''' Values 10 to 13 continue after the aliases, which reuse 0 to 8.
        ''' </summary>
        AlphaNumericSpecialCharacters_UpperCaseOnly = 10
        AlphaNumericSpecialCharacters_LowerCaseOnly = 11
        AlphaNumericSpecialCharacters_01 = 12
        AlphaNumericSpecialCharacters_Versions = 13
    End Enum

    Public Enum GenderType
        NotSet = 0
        Male = 1
        Female = 2
        MaleFemale = 3
    End Enum

    Public Enum Language
        ''' <summary>
        ''' Each value is the matching LanguageCodes locale identifier; for example, deu is 1031.
        ''' </summary>
        deu = LanguageCodes.German
        eng = LanguageCodes.English
        fra = LanguageCodes.French
        German = deu
        English = eng
        French = fra
    End Enum

    Public Enum NameFormatType
        FL  'Firstname, Lastname
        GFL  'Gender, Firstname, Lastname
        ''' <summary>
        ''' Unnumbered members take 0, 1 and 2 in order.
        ''' </summary>
        _fL
        firstname_lastname = FL
        salutation_firstname_lastname = GFL
        firstname_lastname_short = _fL
    End Enum

    Public Enum RamdomType
        Numeric = 0
        AlphaNumeric = 1
        UpperAlphaNumeric = 2
        LowerAlphanumeric = 3
        Alpha = 4
        UpperAlpha = 5
        LowerAlpha = 6
        NumbersOnly = Numeric
        AlphaNumericUpper_Lower = AlphaNumeric
        AlphaNumericUpper = UpperAlphaNumeric
        AlphaNumericLower = LowerAlphanumeric
        Alpha_Upper_Lower = Alpha
        AlphaUpper = UpperAlpha
        AlphaMixedCaps = LowerAlpha
    End Enum

    Public Enum ScreenPosition
        NotSet = 0
        ''' <summary>
        ''' NotSet and TopLeft are both 0, so an unset position reads as top left.
        ''' </summary>
        TopLeft = 0
        TopCenter = 1
        TopRight = 2
        MiddleLeft = 3
        MiddleCenter = 4
        MiddleRight = 5
        BottomLeft = 6
        BottomCenter = 7
        BottomRight = 8
    End Enum

    Public Class SupportTickets
        Public Enum EntryType As Integer
            Question = 1
            Answer = 2
        End Enum

        Public Enum HandlingTime As Integer
            High = 24
            Middle = 48
            Low = 72
        End Enum

        Public Enum Priority As Integer
            ''' <summary>
            ''' Lower numbers rank higher, from VeryHigh at 1 to Low at 4.
            ''' </summary>
            VeryHigh = 1
            High = 2
            Middle = 3
            Low = 4
        End Enum

        Public Enum Search As Integer
            NotSet = 0
            TicketID = 1
            Customer = 2
            Email = 3
            Subject = 4
            Content = 5
            SubjectAndContent = 6
        End Enum

        Public Enum Status As Integer
            ''' <summary>
            ''' These are stored numbers, and the gap between 3 and 8 leaves no names for 4 to 7.
            ''' </summary>
            NewTicket = 0
            Answered = 1
            NewEntry = 2
            AnswerNotSent = 3
            Closed = 8
            Deleted = 9
        End Enum
    End Class
End Module
