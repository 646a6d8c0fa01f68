''' <summary>
''' Groups plain data classes: an agent record, a country row, SMTP settings, a host name and an
''' uploaded file. The Agent constructors turn a ';'-separated rights string into a list through
''' Common.StringToArrayList, but only for agent types above SuperAdmin. UploadFile derives its
''' GUID, bare file name and FileType from what it is given.
''' </summary>
Public Class Structures

    Public Class Agent
        ''' <summary>Agent types below WebMasterRole (the super admins) hold every right.</summary>
        Public Enum AgentTypes
            ''' <summary>
            ''' Tied to Enums.AgentType.Agent, so it is 2 and follows that member if it is
            ''' renumbered.
            ''' </summary>
            WebMasterRole = Enums.AgentType.Agent
        End Enum

        Public Property GUID As String
        Public Property AgentType As Enums.AgentType
        Public Property AgentLevel As Enums.AgentLevel
        Public Property Name As String
        ''' <summary>
        ''' Holds numbers of Enums.Rights; it stays empty for RealSuperAdmin and SuperAdmin, since
        ''' the constructors parse rights only above SuperAdmin.
        ''' </summary>
        Public Property Rights As ArrayList
        Public Property Schemes As ArrayList
        Public Property Email As String
        Public Property LastLogin As Date

        Public Property CustomerReferer As String
        Public Property CustomerNumber As Integer
        Public Property CustomerCompany As String
        Public Property CustomerLanguage As Enums.Language

        ''' <summary>
        ''' Gives every property a non-Nothing value, with empty Rights and Schemes lists and
        ''' English as the customer language.
        ''' </summary>
        Public Sub New()
            GUID = ""
            AgentType = Enums.AgentType.Agent
            AgentLevel = Enums.AgentLevel.NotSet
            Rights = New ArrayList
            Schemes = New ArrayList
            Name = ""
            Email = ""
            LastLogin = New Date(1899, 12, 31)

            CustomerReferer = ""
            CustomerNumber = 0
            CustomerCompany = ""
            CustomerLanguage = Enums.Language.eng

            Rights = New ArrayList
        End Sub

        Public Sub New(ByVal aGUID As String, ByVal aAgentType As Enums.AgentType, ByVal aRights As String, ByVal aFirstname As String, ByVal aLastname As String, ByVal aEmail As String, ByVal aLastLogin As Date, ByVal aCustomerReferer As String, ByVal aCustomerNumber As Integer, ByVal aCustomerCompany As String, ByVal aCustomerLanguage As Enums.Language)
            GUID = aGUID
            AgentType = aAgentType
            Rights = New ArrayList
            ' First and last name are joined by one space, so "A" and "B" give "A B"; an empty
            ' first name leaves a leading space.
            Name = String.Format("{0} {1}", aFirstname, aLastname)
            Email = aEmail
            LastLogin = aLastLogin

            CustomerReferer = aCustomerReferer
            CustomerNumber = aCustomerNumber
            CustomerCompany = aCustomerCompany
            CustomerLanguage = aCustomerLanguage

            ' Types 2 to 5 (Agent up to SupportTicketCustomer) have their rights text parsed,
            ' asking for Integer items; types 0 and 1 keep the empty list set above.
            If aAgentType > Enums.AgentType.SuperAdmin Then Rights = Common.StringToArrayList(aRights, ";", GetType(Integer))
        End Sub

        ''' <summary>
        ''' Takes schemes as well but no customer data, so the customer properties and AgentLevel
        ''' keep their type defaults.
        ''' </summary>
        Public Sub New(ByVal aGUID As String, ByVal aAgentType As Enums.AgentType, ByVal aRights As String, ByVal aSchemes As String, ByVal aFirstname As String, ByVal aLastname As String, ByVal aEmail As String, ByVal aLastLogin As Date)
            GUID = aGUID
            AgentType = aAgentType
            Rights = New ArrayList
            Schemes = New ArrayList
            Name = String.Format("{0} {1}", aFirstname, aLastname)
            Email = aEmail
            LastLogin = aLastLogin

            If aAgentType > Enums.AgentType.SuperAdmin Then
                Rights = Common.StringToArrayList(aRights, ";", GetType(Integer))
                ' Schemes are asked for as String items, unlike the Integer rights.
                Schemes = Common.StringToArrayList(aSchemes, ";", GetType(String))
            End If
        End Sub

        ''' <summary>
        ''' The only constructor that takes an AgentLevel.
        ''' </summary>
        Public Sub New(ByVal aGUID As String, ByVal aAgentType As Enums.AgentType, ByVal aAgentLevel As Enums.AgentLevel, ByVal aRights As String, ByVal aFirstname As String, ByVal aLastname As String, ByVal aEmail As String, ByVal aLastLogin As Date, ByVal aCustomerReferer As String, ByVal aCustomerNumber As Integer, ByVal aCustomerCompany As String, ByVal aCustomerLanguage As Enums.Language)
            GUID = aGUID
            AgentType = aAgentType
            AgentLevel = aAgentLevel
            Rights = New ArrayList
            Schemes = New ArrayList
            Name = String.Format("{0} {1}", aFirstname, aLastname)
            Email = aEmail
            LastLogin = aLastLogin

            CustomerReferer = aCustomerReferer
            CustomerNumber = aCustomerNumber
            CustomerCompany = aCustomerCompany
            CustomerLanguage = aCustomerLanguage

            If aAgentType > Enums.AgentType.SuperAdmin Then Rights = Common.StringToArrayList(aRights, ";", GetType(Integer))
        End Sub

    End Class

    Public Class Country
        Public Property GUID As String
        Public Property IsActive As Boolean
        Public Property Name As String
        Public Property ISO2 As String
        Public Property ISO3 As String
        Public Property NumCode As Integer
        Public Property Zone As Integer
        Public Property TaxZone As Integer
    End Class

    ''' <summary>
    ''' Public fields, each starting as an empty string when the parameterless constructor is used.
    ''' </summary>
    Public Class SMTP
        Public Host As String
        Public Username As String
        Public Password As String
        Public [EMail] As String
        Public Name As String

        Public Sub New()
            Host = ""
            Username = ""
            Password = ""
            EMail = ""
            Name = ""
        End Sub


        Public Sub New(inHost As String, inUsername As String, inPassword As String, inEmail As String, inName As String)
            Host = inHost
            Username = inUsername
            Password = inPassword
            EMail = inEmail
            Name = inName
        End Sub
    End Class

    Public Class EnabledDomain___OBSOLETE
        Public HTTP_HOST As String

        Public Sub New()
            HTTP_HOST = ""
        End Sub


        Public Sub New(inHTTP_HOST As String)
            HTTP_HOST = inHTTP_HOST
        End Sub
    End Class

    ''' <summary>
    ''' Describes one uploaded file; both constructors fill in a missing GUID, strip any folder path
    ''' and map the extension to FileTypes.
    ''' </summary>
    Public Class UploadFile
        Public GUID As String
        Public FileType As FileTypes
        Public FileName As String
        Public FileSize As Integer
        Public FileBytes As Byte()

        Public ImageThumb As Byte()

        Public Enum FileTypes
            NotSet = 0

            png = 11
            jpg = 12
            jpeg = 13
            gif = 14
            bmp = 15

            tif = 16
            tiff = 17

            pdf = 21

            rar = 51

            zip = 61
        End Enum

        ''' <summary>
        ''' Carries no bytes, so FileSize stays 0 and FileBytes and ImageThumb stay Nothing.
        ''' </summary>
        Public Sub New(ByVal _guid As String, ByVal _fileName As String, ByVal _fileExtension As String)
            GUID = _guid
            FileType = FileTypes.NotSet
            FileName = _fileName

            ' In VB comparisons "" also matches Nothing, so both cases get a new GUID from
            ' Common.NewGUID(32).
            If GUID = "" Then
                GUID = Common.NewGUID(32)
            End If

            ' Keeps only the part after the last backslash, so "C:\docs\Scan.JPG" becomes
            ' "Scan.JPG".
            If FileName > "" AndAlso FileName.IndexOf("\") > -1 Then
                FileName = FileName.Substring(FileName.LastIndexOf("\") + 1)
            End If

            ' With no extension given, it is taken from the last dot onward, giving ".JPG" for the
            ' example above; a name without a dot leaves it empty.
            If _fileExtension = "" Then
                If FileName > "" AndAlso FileName.Contains(".") Then
                    _fileExtension = FileName.Substring(FileName.LastIndexOf("."))
                End If
            End If

            ' Compares each member name in lower case with the extension stripped of dots and
            ' lowered, so ".JPG" maps to jpg (12); if nothing matches, FileType stays NotSet.
            For Each e As FileTypes In [Enum].GetValues(GetType(FileTypes))
                If [Enum].GetName(GetType(FileTypes), e).ToLower() = LCase(Replace(_fileExtension, ".", "")) Then
                    FileType = e
                End If
            Next
        End Sub

        Public Sub New(ByVal _guid As String, ByVal _fileName As String, ByVal fileExtension As String, ByVal _fileBytes As Byte(), ByVal _imageThumb As Byte())
            GUID = _guid
            FileType = FileTypes.NotSet
            FileName = _fileName
            ' _fileBytes must not be Nothing, since its Length is read here.
            FileSize = _fileBytes.Length
            FileBytes = _fileBytes
            ImageThumb = _imageThumb

            If GUID = "" Then
                GUID = Common.NewGUID(32)
            End If

            If FileName > "" AndAlso FileName.IndexOf("\") > -1 Then
                FileName = FileName.Substring(FileName.LastIndexOf("\") + 1)
            End If

            If fileExtension = "" Then
                If FileName > "" AndAlso FileName.Contains(".") Then
                    fileExtension = FileName.Substring(FileName.LastIndexOf("."))
                End If
            End If

            For Each e As FileTypes In [Enum].GetValues(GetType(FileTypes))
                If [Enum].GetName(GetType(FileTypes), e).ToLower() = LCase(Replace(fileExtension, ".", "")) Then
                    FileType = e
                    ' Member names are distinct, so stopping at the first match gives the same
                    ' result as scanning all of them.
                    Exit For
                End If
            Next
        End Sub
    End Class

 End Class
