''' <summary>
''' Shared enumerations for support tickets, agents, rights, input checks, languages, random kinds
''' and screen positions; several are stored or compared by their numbers, so those numbers are
''' fixed.
''' </summary>
Public Module Enums

    Public Class SupportTickets
        Public Enum EntryType
            Question = 1
            Answer = 2
        End Enum

        Public Enum HandlingTime
            High = 24
            Middle = 48
            Low = 72
        End Enum

        Public Enum Priority
            ''' <summary>
            ''' A smaller number means more urgent.
            ''' </summary>
            VeryHigh = 1
            High = 2
            Middle = 3
            Low = 4
        End Enum

        Public Enum Search
            NotSet = 0

            TicketID = 1
            Customer = 2
            Email = 3
            Subject = 4
            Content = 5
            SubjectAndContent = 6
        End Enum

        Public Enum Status
            ''' <summary>
            ''' Values 4 to 7 are not used; Closed and Deleted sit apart at 8 and 9.
            ''' </summary>
            NewTicket = 0

            Answered = 1
            NewEntry = 2
            AnswerNotSent = 3

            Closed = 8
            Deleted = 9
        End Enum
    End Class

    Public Enum AgentLevel
        NotSet = 0

        Viewer = 1
        Member = 3
        Manager = 5
        TeamLeader = 7
        Supervisor = 9
    End Enum

#Region "BuffledEnums"
    Public Enum AgentType
        ''' <summary>
        ''' Order matters: Structures.Agent parses rights only for types above SuperAdmin, so the
        ''' two admin types must keep the lowest numbers.
        ''' </summary>
        RealSuperAdmin = 0
        SuperAdmin = 1
        Agent = 2
        distributor = 3
        partner = 4
        SupportTicketCustomer = 5
    End Enum

    ''' <summary>
    ''' The rights an agent holds, stored by number in the agent's Rights list (see PageRights).
    ''' </summary>
    Public Enum Rights
        ''' <summary>
        ''' These numbers are what an agent's Rights list holds, so changing one changes the meaning
        ''' of stored rights.
        ''' </summary>
        Scheme_View = 1
        Scheme_Edit = 2
        Params_SchemeParams = 3
        Params_ParamsEditor = 4
        Params_SchemeAccounts = 5
        Params_SchemeContacts = 6
        Setups_View = 7
        Brands_BrandedFiles_View = 8
        Setups_SetupTemplate_View = 9
    End Enum

    ''' <summary>Who sends a message to the phones; the number is passed to the message editor.</summary>
    Public Enum AutoprovMessageSenders
        ByScheme = 1
    End Enum

    Public Enum CheckInputType
        ''' <summary>
        ''' No values are given, so members count from 0 in order; inserting one in the middle
        ''' renumbers all that follow.
        ''' </summary>
        numeric
        alphaNumeric
        lowerAlphaNumeric
        upperAlphaNumeric
        password
        licid
        e5PurchaseId
        email
        phone

        gcmClientST
        intNumber
    End Enum

    Public Enum GenderType
        NotSet = 0
        Male = 1
        Female = 2
    End Enum

    Public Enum Language
        ''' <summary>
        ''' Uses the same numbers as LanguageCodes for the same three languages, so one can be cast
        ''' to the other.
        ''' </summary>
        deu = 1031
        eng = 1033
        fra = 1036
    End Enum

    Public Enum NameFormatType
        FL
        GFL
        _fL
    End Enum

    Public Enum RamdomType
        Numeric = 0
        AlphaNumeric = 1
        Alpha = 2
        Hexadecimal = 3

        LowerAlphanumeric = 4
        UpperAlphaNumeric = 5
        LowerAlpha = 6
        UpperAlpha = 7
        LowerHexadecimal = 8
        UpperHexadecimal = 9
    End Enum

    Public Enum ScreenPosition
        ''' <summary>
        ''' NotSet and TopLeft both equal 0 and cannot be told apart once stored as a number.
        ''' </summary>
        NotSet = 0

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

    Public Enum ServiceRequestType
        paypal = 866
    End Enum

#End Region

End Module
