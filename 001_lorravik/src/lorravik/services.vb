Imports System.Net
Imports HttpUtility = System.Web.HttpUtility

Namespace lorravik
Public Class services
    ''' <summary>
    ''' One license snapshot for a user and app. The constructor fills the single copy in result,
    ''' and the list paths build temporary copies of it to choose from. Being a Structure, every
    ''' assignment copies it, so changing a list item or a returned value never touches result.
    ''' </summary>
    Structure UserLicense
        ''' <summary>
        ''' Overall verdict. An active personal, trial or enterprise date sets it. It is cleared
        ''' when another machine holds the session or the enterprise seat count is used up.
        ''' </summary>
        Public gotLicense As Boolean
        Public isTrial As Boolean
        Public isExpired As Boolean
        Public isEnterprise As Boolean
        Public isEnterpriseMaxed As Boolean
        ''' <summary>
        ''' Set when the server reports a logged node that is neither string-table entry 3 nor this
        ''' machine's device node.
        ''' </summary>
        Public isAlreadyLoggedIn As Boolean
        Public hadPreviousTrial As Boolean
        ''' <summary>
        ''' Date fields hold 1980-01-01 when the server sent no usable value, so compare against
        ''' that placeholder rather than Date.MinValue.
        ''' </summary>
        Public datExpires As DateTime
        Public datTrialExpires As DateTime
        Public datcreated_at As DateTime
        Public strnotes As String
        Public datlastaccess As DateTime
        Public datEntExpires As DateTime
        Public datEntCreated_at As DateTime
        Public datEntLastAccess As DateTime
        Public strEntAdmins As String
        Public strEntUsers As String
        ''' <summary>
        ''' Seat total and seats used. When used is greater than or equal to total,
        ''' isEnterpriseMaxed is set and gotLicense is cleared.
        ''' </summary>
        Public intEntTotal As Integer
        Public intEntAccessed As Integer
        Public strVendor As String
        Public strProduct As String
        Public strUrl As String
        Public strCycle As String
        Public isDisabled As Boolean
        ''' <summary>
        ''' Trial length in days, taken from the app record. It stays 0 when no app record came
        ''' back, which makes ActivateTrial refuse.
        ''' </summary>
        Public intTrialdef As Integer
        Public intID As Integer
        Public strLoggedNode As String
        ''' <summary>
        ''' Processor ID and BIOS serial joined by string-table entry 0. It is compared with
        ''' strLoggedNode and sent to the server on logout and on trial activation.
        ''' </summary>
        Public strDeviceNode As String
        Public strUserEmail As String
        Public strAppCode As String
        Public trialNode As String
    End Structure
    ''' <summary>
    ''' The only state the other methods read. ReturnLicenseDetails, ActivateTrial, SaveTrial and
    ''' CloseLicenseSession all depend on the constructor having filled it.
    ''' </summary>
    Private result As UserLicense
    ''' <summary>
    ''' When True, user-facing messages go into strMessages instead of a message box.
    ''' </summary>
    Private noMsgs As Boolean
    ''' <summary>
    ''' Shared by every instance, so with several instances the last suppressed message overwrites
    ''' earlier ones. It is only written while noMsgs is True.
    ''' </summary>
    Public Shared strMessages As String

    ''' <summary>
    ''' Can be called after construction to change how ActivateTrial reports. Messages raised during
    ''' construction depend on the value passed to New.
    ''' </summary>
    Public Sub suppressMessages(ByVal boolSuppress As Boolean)
        noMsgs = boolSuppress
    End Sub

    ''' <summary>
    ''' Runs the whole check at construction: login, then the personal license data, then the app
    ''' record, then the enterprise data, each a blocking network request. Later data overwrites
    ''' fields set by earlier data, so the enterprise record has the last word on gotLicense and
    ''' isExpired. Parsing and network exceptions are not caught and surface from New.
    ''' </summary>
    Public Sub New(ByVal username As String, ByVal password As String, ByVal appid As String, Optional ByVal noMessages As Boolean = False)
        ' Must come first so the login failure branch knows whether to show or store its message.
        suppressMessages(noMessages)
        Dim loginStatus As String = Login(username, password)
        ' Clears every field, so a failed login leaves gotLicense and all flags False with only
        ' email, app code and device node filled.
        result = Nothing
        result.gotLicense = False
        result.isAlreadyLoggedIn = False
        result.strUserEmail = username
        result.strAppCode = appid
        ' Hardware is read through WMI even when login then fails.
        result.strDeviceNode = GetProcessorID() & Resources.StringTable.GetText0() & GetBIOSSerial()
        ' Only a whole response body exactly equal to string-table entry 1 counts as success. Any
        ' other body becomes the message shown or stored below.
        If loginStatus = Resources.StringTable.GetText1() Then
            Dim userdat As String = ""
            userdat = GetLicenseDat(appid, username)
            ' A body of zero or one character means no personal license, and checking moves on to
            ' the app record.
            If userdat.Length > 1 Then
                ' Exactly one '|' selects the single-record parse. Zero, or two or more, take the
                ' list path, which splits on '|' first.
                If CountCharacter(userdat, "|") = 1 Then
                    ' Fields by position: 0 user, 1 expiry, 2 trial expiry, 3 created, 4 notes, 5
                    ' last access, 6 record id, 7 logged node, 8 trial node. Fewer than nine
                    ' fields throws IndexOutOfRangeException.
                    Dim userelements As String() = userdat.Split("*")
                    ' If the first field is not this username, the record is skipped and result
                    ' keeps only email, app code and device node.
                    If userelements(0) = username Then
                        Dim userexp As String = userelements(1)
                        Dim usertrialexp As String = userelements(2)
                        Dim usercreated As String = userelements(3)
                        Dim usernotes As String = userelements(4)
                        Dim userlastaccess As String = userelements(5)
                        Dim userid As String = userelements(6)
                        Dim userlnode As String = userelements(7)
                        Dim usertnode As String = userelements(8).Replace(Resources.StringTable.GetText2(), Resources.StringTable.GetText3())
                        result.trialNode = usertnode
                        ' Implicit string-to-Integer conversion; a non-numeric id throws
                        ' InvalidCastException.
                        result.intID = userid
                        result.strLoggedNode = userlnode
                        ' A logged node of entry 3, or this machine's own node, lets checking
                        ' continue. Any other node means another machine holds the session.
                        If result.strLoggedNode = Resources.StringTable.GetText3() Then

                        ElseIf result.strLoggedNode = result.strDeviceNode Then

                        Else
                            result.isAlreadyLoggedIn = True
                            ' Leaves the constructor early, so no app or enterprise data is
                            ' fetched and gotLicense stays False.
                            Return
                        End If

                        ' Entry 4 is replaced with entry 0 in each date string before it is split
                        ' on '-'.
                        userexp = userexp.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                        usertrialexp = usertrialexp.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                        usercreated = usercreated.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                        userlastaccess = userlastaccess.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                        ' Either of entries 5 or 6 marks a missing date. It is stored as the
                        ' 1980-01-01 placeholder and counted as expired.
                        If userexp = Resources.StringTable.GetText5() Or userexp = Resources.StringTable.GetText6() Then
                            result.datExpires = New Date(1980, 1, 1)
                            result.isExpired = True
                        Else
                            Dim actdate As Date
                            Dim expelement As String() = userexp.Split("-")
                            ' Expects year, month, day order. Non-numeric parts throw from CInt,
                            ' and an impossible month or day throws ArgumentOutOfRangeException
                            ' from the Date constructor.
                            actdate = New Date(CInt(expelement(0)), CInt(expelement(1)), CInt(expelement(2)))
                            result.datExpires = actdate
                            ' Today at midnight, so time of day is ignored. An expiry equal to
                            ' today's date passes the >= test and stays active until the date
                            ' changes.
                            Dim curdate As New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
                            If actdate >= curdate Then
                                result.isExpired = False
                                result.gotLicense = True
                            Else
                                result.isExpired = True
                            End If
                            ' Any parsed paid expiry, active or not, marks the user as having had
                            ' a license, which later blocks ActivateTrial.
                            result.hadPreviousTrial = True
                        End If
                        ' An active trial date grants the license on its own even after the paid
                        ' expiry passed, so isExpired and gotLicense can both be True.
                        If usertrialexp = Resources.StringTable.GetText5() Or usertrialexp = Resources.StringTable.GetText6() Then
                            result.datTrialExpires = New Date(1980, 1, 1)
                        Else
                            result.hadPreviousTrial = True
                            Dim acttrialdate As Date
                            Dim trialexpelement As String() = usertrialexp.Split("-")
                            acttrialdate = New Date(CInt(trialexpelement(0)), CInt(trialexpelement(1)), CInt(trialexpelement(2)))
                            result.datTrialExpires = acttrialdate
                            Dim curtriadate As New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
                            If acttrialdate >= curtriadate Then
                                result.isTrial = True
                                result.gotLicense = True
                            Else
                                result.isTrial = False
                            End If
                        End If
                        ' Unlike the other dates, the created date has no placeholder case and
                        ' must always be a numeric year-month-day.
                        Dim creatdate As Date
                        Dim createlement As String() = usercreated.Split("-")
                        creatdate = New Date(CInt(createlement(0)), CInt(createlement(1)), CInt(createlement(2)))

                        result.datcreated_at = creatdate
                        result.strnotes = usernotes
                        ' An empty last-access value is accepted here too and becomes the
                        ' placeholder.
                        If userlastaccess = Resources.StringTable.GetText5() Or userlastaccess = Resources.StringTable.GetText6() Or userlastaccess.Length < 1 Then
                            result.datlastaccess = New Date(1980, 1, 1)
                        Else
                            Dim acttdate As Date
                            Dim lastexpelement As String() = userlastaccess.Split("-")
                            acttdate = New Date(CInt(lastexpelement(0)), CInt(lastexpelement(1)), CInt(lastexpelement(2)))
                            result.datlastaccess = acttdate
                        End If

                    End If
                Else
                    ' Each '|' piece that contains entry 7 and names this user becomes a
                    ' candidate. One candidate is chosen after the loop.
                    Dim userlist As New List(Of UserLicense)
                    Dim userdats As String() = userdat.Split("|")
                    For Each udata As String In userdats
                        If udata.Contains(Resources.StringTable.GetText7()) Then
                            ' Starts as a copy of result, so email, app code and device node carry
                            ' over. Setting fields on entry leaves result alone until it is
                            ' assigned back.
                            Dim entry As UserLicense = result
                            With entry
                                Dim userelements As String() = udata.Split("*")
                                If userelements(0) = username Then
                                    Dim userexp As String = userelements(1)
                                    Dim usertrialexp As String = userelements(2)
                                    Dim usercreated As String = userelements(3)
                                    Dim usernotes As String = userelements(4)
                                    Dim userlastaccess As String = userelements(5)
                                    Dim userid As String = userelements(6)
                                    Dim userlnode As String = userelements(7)
                                    Dim usertnode As String = userelements(8).Replace(Resources.StringTable.GetText2(), Resources.StringTable.GetText3())

                                    ' Entry 2 in the trial node has already been replaced with
                                    ' entry 3 on the line above.
                                    .trialNode = usertnode
                                    .intID = userid
                                    .strLoggedNode = userlnode
                                    .strDeviceNode = result.strDeviceNode
                                    If .strLoggedNode = Resources.StringTable.GetText3() Then

                                    ElseIf .strLoggedNode = .strDeviceNode Then

                                    Else
                                        .isAlreadyLoggedIn = True
                                        ' strAppCode is always a copied, non-Nothing value here,
                                        ' so result takes this entry at once, marked as logged in
                                        ' elsewhere. Unlike the single-record path, parsing then
                                        ' continues instead of returning.
                                        If Not .strAppCode Is Nothing Then result = entry
                                        userlist.Add(entry)
                                    End If

                                    userexp = userexp.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                                    usertrialexp = usertrialexp.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                                    usercreated = usercreated.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                                    userlastaccess = userlastaccess.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                                    If userexp = Resources.StringTable.GetText5() Or userexp = Resources.StringTable.GetText6() Then
                                        .datExpires = New Date(1980, 1, 1)
                                        .isExpired = True
                                    Else
                                        Dim actdate As Date
                                        Dim expelement As String() = userexp.Split("-")
                                        actdate = New Date(CInt(expelement(0)), CInt(expelement(1)), CInt(expelement(2)))
                                        .datExpires = actdate
                                        Dim curdate As New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
                                        If actdate >= curdate Then
                                            .isExpired = False
                                            .gotLicense = True
                                        Else
                                            .isExpired = True
                                        End If
                                        .hadPreviousTrial = True
                                    End If
                                    If usertrialexp = Resources.StringTable.GetText5() Or usertrialexp = Resources.StringTable.GetText6() Then
                                        .datTrialExpires = New Date(1980, 1, 1)
                                    Else
                                        Dim acttrialdate As Date
                                        Dim trialexpelement As String() = usertrialexp.Split("-")
                                        acttrialdate = New Date(CInt(trialexpelement(0)), CInt(trialexpelement(1)), CInt(trialexpelement(2)))
                                        .datTrialExpires = acttrialdate
                                        Dim curtriadate As New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
                                        If acttrialdate >= curtriadate Then
                                            .isTrial = True
                                            .gotLicense = True
                                        Else
                                            .isTrial = False
                                        End If
                                        ' The list path sets hadPreviousTrial for a parsed trial
                                        ' date, as the single-record path does.
                                        .hadPreviousTrial = True
                                    End If
                                    Dim creatdate As Date
                                    Dim createlement As String() = usercreated.Split("-")
                                    creatdate = New Date(CInt(createlement(0)), CInt(createlement(1)), CInt(createlement(2)))

                                    .datcreated_at = creatdate
                                    .strnotes = usernotes
                                    If userlastaccess = Resources.StringTable.GetText5() Or userlastaccess = Resources.StringTable.GetText6() Or userlastaccess.Length < 1 Then
                                        .datlastaccess = New Date(1980, 1, 1)
                                    Else
                                        Dim acttdate As Date
                                        Dim lastexpelement As String() = userlastaccess.Split("-")
                                        acttdate = New Date(CInt(lastexpelement(0)), CInt(lastexpelement(1)), CInt(lastexpelement(2)))
                                        .datlastaccess = acttdate
                                    End If
                                    userlist.Add(entry)
                                End If

                            End With
                        End If
                    Next
                    ' Selection rule: among candidates with an active license, take the one with
                    ' the latest datcreated_at. If none is active, take the latest of all. For
                    ' example, with two candidates where only the older is active, the older one
                    ' wins.
                    Dim bestuser As List(Of UserLicense) = userlist.FindAll(Function(u) u.gotLicense)

                    If bestuser.Count = 0 Then
                        ' On an empty list, FirstOrDefault yields a blank UserLicense whose
                        ' strAppCode is Nothing. The check below then leaves result unchanged.
                        Dim rl = userlist _
                                .OrderByDescending(Function(u As UserLicense) u.datcreated_at) _
                                .Take(1) _
                                .FirstOrDefault


                        ' rl is a copy, so this only affects the value about to be stored in
                        ' result. A winner held by another machine never grants a license.
                        If rl.isAlreadyLoggedIn = True Then
                            rl.gotLicense = False
                        End If
                        If Not rl.strAppCode Is Nothing Then result = rl
                    Else
                        Dim rl2 = bestuser _
                                .OrderByDescending(Function(u As UserLicense) u.datcreated_at) _
                                .Take(1) _
                                .FirstOrDefault
                        ' Same rule for an active winner: a session held elsewhere withdraws the
                        ' license.
                        If rl2.isAlreadyLoggedIn = True Then
                            rl2.gotLicense = False
                        End If
                        If Not rl2.strAppCode Is Nothing Then result = rl2
                    End If


                End If

            End If
            ' The app record is fetched whether or not personal data was found.
            Dim appdat As String = ""
            appdat = GetAppDat(appid)
            If appdat.Length > 1 Then
                ' Fields by position: 0 vendor, 1 product, 2 url, 3 cycle, 4 disabled flag, 5
                ' trial days. Fewer than six throws IndexOutOfRangeException.
                Dim vendorslements As String() = appdat.Split("*")
                Dim vendor As String = vendorslements(0)
                Dim product As String = vendorslements(1)
                Dim url As String = vendorslements(2)
                Dim driptype As String = vendorslements(3)
                Dim isdisabled As String = vendorslements(4)
                Dim trialdef As String = vendorslements(5)
                result.strVendor = vendor
                result.strProduct = product
                result.strUrl = url
                result.strCycle = driptype
                ' Disabled only on an exact match with entry 8; any other value, including empty,
                ' means enabled.
                If isdisabled = Resources.StringTable.GetText8() Then
                    result.isDisabled = True
                Else
                    result.isDisabled = False
                End If
                ' Implicit conversion; a non-numeric trial length throws InvalidCastException.
                result.intTrialdef = trialdef
            End If
            Dim enterprisedat As String = ""
            ' Enterprise data is applied last, so it can override the personal and trial verdict.
            enterprisedat = GetEnterpriseDat(appid, username)
            If enterprisedat.Length > 1 Then
                If CountCharacter(enterprisedat, "|") = 1 Then
                    ' Fields by position: 0 expiry, 1 trial expiry, 2 created, 3 last access, 4
                    ' admins, 5 users, 6 seat total, 7 seats used, 8 logged node, 9 record id.
                    Dim userelements As String() = enterprisedat.Split("*")
                    Dim userexp As String = userelements(0)
                    Dim usertrialexp As String = userelements(1)
                    Dim usercreated As String = userelements(2)
                    Dim userlastaccess As String = userelements(3)
                    Dim entadmin As String = userelements(4)
                    Dim entusers As String = userelements(5)
                    Dim entcounter As String = userelements(6)
                    Dim entaccessed As String = userelements(7)
                    userexp = userexp.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                    usertrialexp = usertrialexp.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                    usercreated = usercreated.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                    userlastaccess = userlastaccess.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                    ' A substring test, so the username only has to appear somewhere inside the
                    ' users field.
                    If entusers.Contains(username) Then
                        Dim userlnode As String = userelements(8)
                        Dim userid As String = userelements(9).Replace(Resources.StringTable.GetText2(), Resources.StringTable.GetText3())
                        ' Overwrites the personal record id, so later logout requests send the
                        ' enterprise id.
                        result.intID = userid
                        result.strLoggedNode = userlnode
                        ' The logged node is stored, but unlike the personal path it never sets
                        ' isAlreadyLoggedIn or returns early.
                        If result.strLoggedNode = Resources.StringTable.GetText3() Then

                        Else

                        End If
                        ' A missing enterprise expiry only stores the placeholder. isExpired and
                        ' gotLicense keep whatever the personal check set.
                        If userexp = Resources.StringTable.GetText5() Or userexp = Resources.StringTable.GetText6() Or userexp.Length < 1 Then
                            result.datEntExpires = New Date(1980, 1, 1)
                        Else
                            Dim actdate As Date
                            Dim expelement As String() = userexp.Split("-")
                            actdate = New Date(CInt(expelement(0)), CInt(expelement(1)), CInt(expelement(2)))
                            result.datEntExpires = actdate
                            Dim curdate As New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
                            If actdate >= curdate Then
                                ' An active enterprise date sets isExpired False and gotLicense
                                ' True even after a personal license lapsed. An elapsed one sets
                                ' isExpired but leaves a gotLicense granted by a personal or trial
                                ' date.
                                result.isExpired = False
                                result.isEnterprise = True
                                result.gotLicense = True
                            Else
                                result.isExpired = True
                                result.isEnterprise = False
                            End If
                            result.hadPreviousTrial = True
                        End If
                        If usercreated = Resources.StringTable.GetText5() Or usercreated = Resources.StringTable.GetText6() Or usercreated.Length < 1 Then
                            result.datEntCreated_at = New Date(1980, 1, 1)
                        Else

                            Dim creatdate As Date
                            Dim createlement As String() = usercreated.Split("-")
                            creatdate = New Date(CInt(createlement(0)), CInt(createlement(1)), CInt(createlement(2)))

                            result.datEntCreated_at = creatdate
                        End If
                        If userlastaccess = Resources.StringTable.GetText5() Or userlastaccess = Resources.StringTable.GetText6() Or userlastaccess.Length < 1 Then
                            result.datEntLastAccess = New Date(1980, 1, 1)
                        Else
                            Dim acttdate As Date
                            Dim lastexpelement As String() = userlastaccess.Split("-")
                            acttdate = New Date(CInt(lastexpelement(0)), CInt(lastexpelement(1)), CInt(lastexpelement(2)))
                            result.datEntLastAccess = acttdate
                        End If
                        result.strEntAdmins = entadmin
                        result.strEntUsers = entusers
                        ' In VB, comparing a String with Nothing is also True for an empty string.
                        ' So empty, Nothing and entry 3 all give a total of 0 and a maxed pool.
                        If entcounter = Resources.StringTable.GetText3() Or entcounter = Nothing Then
                            result.intEntTotal = 0
                            result.isEnterpriseMaxed = True
                        Else
                            result.intEntTotal = entcounter
                        End If
                        ' Seat check: with total 5, a used count of 4 passes, and 5 marks the pool
                        ' maxed and clears gotLicense. With total 0, every used count, even 0, is
                        ' maxed.
                        If entaccessed = Resources.StringTable.GetText3() Or entaccessed = Nothing Then
                            result.intEntAccessed = 0
                            If result.intEntAccessed >= result.intEntTotal Then
                                result.isEnterpriseMaxed = True
                                result.gotLicense = False
                            Else
                                result.isEnterpriseMaxed = False
                            End If

                        Else
                            ' Implicit conversion; a non-numeric count throws
                            ' InvalidCastException.
                            result.intEntAccessed = entaccessed
                            If result.intEntAccessed >= result.intEntTotal Then
                                result.isEnterpriseMaxed = True
                                result.gotLicense = False
                            Else
                                result.isEnterpriseMaxed = False
                            End If
                        End If

                    Else
                        ' A user missing from the list only gets isEnterprise False; fields set by
                        ' the personal check stay as they were.
                        result.isEnterprise = False
                    End If
                Else
                    ' The same parse per piece containing entry 7. Only entries that end with
                    ' isEnterprise True become candidates.
                    Dim userlist As New List(Of UserLicense)
                    Dim userdats As String() = enterprisedat.Split("|")
                    For Each udata As String In userdats
                        If udata.Contains(Resources.StringTable.GetText7()) Then
                            ' isEnterprise is always False in result at this point. An entry
                            ' therefore only becomes a candidate when its own enterprise expiry is
                            ' today or later.
                            Dim entry As UserLicense = result
                            With entry
                                Dim userelements As String() = udata.Split("*")
                                Dim userexp As String = userelements(0)
                                Dim usertrialexp As String = userelements(1)
                                Dim usercreated As String = userelements(2)
                                Dim userlastaccess As String = userelements(3)
                                Dim entadmin As String = userelements(4)
                                Dim entusers As String = userelements(5)
                                Dim entcounter As String = userelements(6)
                                Dim entaccessed As String = userelements(7)
                                Dim userlnode As String = userelements(8)
                                Dim userid As String = userelements(9).Replace(Resources.StringTable.GetText2(), Resources.StringTable.GetText3())
                                userexp = userexp.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                                usertrialexp = usertrialexp.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                                usercreated = usercreated.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())
                                userlastaccess = userlastaccess.Replace(Resources.StringTable.GetText4(), Resources.StringTable.GetText0())

                                ' Matches when the username appears inside, or equals, the users
                                ' field.
                                If entusers.Contains(username) Or entusers = username Then
                                    .intID = userid
                                    If userexp = Resources.StringTable.GetText5() Or userexp = Resources.StringTable.GetText6() Or userexp.Length < 1 Then
                                        .datEntExpires = New Date(1980, 1, 1)
                                    Else
                                        Dim actdate As Date
                                        Dim expelement As String() = userexp.Split("-")
                                        actdate = New Date(CInt(expelement(0)), CInt(expelement(1)), CInt(expelement(2)))
                                        .datEntExpires = actdate
                                        Dim curdate As New Date(Date.Now.Year, Date.Now.Month, Date.Now.Day)
                                        If actdate >= curdate Then
                                            .isExpired = False
                                            .isEnterprise = True
                                            .gotLicense = True
                                        Else
                                            .isExpired = True
                                            .isEnterprise = False
                                        End If
                                        result.hadPreviousTrial = True
                                    End If
                                    .strLoggedNode = userlnode
                                    .strDeviceNode = result.strDeviceNode
                                    If .strLoggedNode = Resources.StringTable.GetText3() Then

                                    Else

                                    End If
                                    If usercreated = Resources.StringTable.GetText5() Or usercreated = Resources.StringTable.GetText6() Or usercreated.Length < 1 Then
                                        .datEntCreated_at = New Date(1980, 1, 1)
                                    Else

                                        Dim creatdate As Date
                                        Dim createlement As String() = usercreated.Split("-")
                                        creatdate = New Date(CInt(createlement(0)), CInt(createlement(1)), CInt(createlement(2)))

                                        .datEntCreated_at = creatdate
                                    End If
                                    If userlastaccess = Resources.StringTable.GetText5() Or userlastaccess = Resources.StringTable.GetText6() Or userlastaccess.Length < 1 Then
                                        .datEntLastAccess = New Date(1980, 1, 1)
                                    Else
                                        Dim acttdate As Date
                                        Dim lastexpelement As String() = userlastaccess.Split("-")
                                        acttdate = New Date(CInt(lastexpelement(0)), CInt(lastexpelement(1)), CInt(lastexpelement(2)))
                                        .datEntLastAccess = acttdate
                                    End If
                                    .strEntAdmins = entadmin
                                    .strEntUsers = entusers
                                    If entcounter = Resources.StringTable.GetText3() Or entcounter = Nothing Then
                                        .intEntTotal = 0
                                        .isEnterpriseMaxed = True
                                    Else
                                        .intEntTotal = entcounter
                                    End If
                                    If entaccessed = Resources.StringTable.GetText3() Or entaccessed = Nothing Then
                                        .intEntAccessed = 0
                                        If .intEntAccessed >= .intEntTotal Then
                                            .isEnterpriseMaxed = True
                                            .gotLicense = False
                                        Else
                                            .isEnterpriseMaxed = False
                                        End If

                                    Else
                                        .intEntAccessed = entaccessed
                                        If .intEntAccessed >= .intEntTotal Then
                                            .isEnterpriseMaxed = True
                                            .gotLicense = False
                                        Else
                                            .isEnterpriseMaxed = False
                                        End If
                                    End If

                                Else
                                    .isEnterprise = False
                                End If
                                ' Maxed entries still become candidates but with gotLicense False,
                                ' so the selection below prefers any pool with free seats.
                                If .isEnterprise = True Then userlist.Add(entry)
                            End With
                        End If

                    Next
                    ' Same selection as the personal list: among entries with gotLicense, the
                    ' latest datcreated_at wins, otherwise the latest overall. An empty list
                    ' leaves result as it was.
                    Dim bestuser As List(Of UserLicense) = userlist.FindAll(Function(u) u.gotLicense)

                    If bestuser.Count = 0 Then
                        Dim rl = userlist _
                                    .OrderByDescending(Function(u As UserLicense) u.datcreated_at) _
                                    .Take(1) _
                                    .FirstOrDefault


                        ' A winner held by another machine never grants a license.
                        If rl.isAlreadyLoggedIn = True Then
                            rl.gotLicense = False
                        End If
                        If Not rl.strAppCode Is Nothing Then result = rl
                    Else
                        Dim rl2 = bestuser _
                                .OrderByDescending(Function(u As UserLicense) u.datcreated_at) _
                                .Take(1) _
                                .FirstOrDefault
                        If rl2.isAlreadyLoggedIn = True Then
                            rl2.gotLicense = False
                        End If
                        If Not rl2.strAppCode Is Nothing Then result = rl2
                    End If


                End If
            End If
        Else
            ' On login failure, the server's response text itself is the message.
            If noMsgs = False Then
                MsgBox(loginStatus, MsgBoxStyle.Critical, Resources.StringTable.GetText9())
            Else
                strMessages = loginStatus
            End If
        End If
    End Sub
    ''' <summary>
    ''' Counts exact occurrences of ch; an empty string gives 0. It tells single-record responses
    ''' from lists by their '|' count.
    ''' </summary>
    Public Function CountCharacter(ByVal value As String, ByVal ch As Char) As Integer
        Dim cnt As Integer = 0
        For Each c As Char In value
            If c = ch Then cnt += 1
        Next
        Return cnt
    End Function
    ''' <summary>
    ''' Returns a copy of result. When a non-trial license is held, it first sends the record id and
    ''' this device node to the enterprise or personal logout endpoint, so every such call makes a
    ''' blocking request.
    ''' </summary>
    Public Function ReturnLicenseDetails() As UserLicense
        If result.gotLicense = True And result.isTrial = False Then LogUserOut(result.intID, result.strDeviceNode)
        Return result
    End Function

    ''' <summary>
    ''' Builds a request URL from entries 10 to 12 with the credentials in the query string and
    ''' returns the whole response body. The constructor treats exactly entry 1 as success.
    ''' </summary>
    Public Function Login(ByVal username As String, ByVal password As String) As String
        ' Encoding keeps characters such as & or = in the password from splitting the query.
        password = HttpUtility.UrlEncode(password)
        Dim Url As Object = Resources.StringTable.GetText10() + Resources.StringTable.GetText11() + username + Resources.StringTable.GetText12() + password
        Dim var As Net.HttpWebRequest = CType(WebRequest.Create(Url), Net.HttpWebRequest)
        ' GetResponse throws WebException for error status codes or unreachable hosts, and nothing
        ' here catches it.
        Dim responce As System.Net.HttpWebResponse = var.GetResponse()
        Dim st As System.IO.Stream = responce.GetResponseStream()
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(st)
        Dim transmission As Object = sr.ReadToEnd()
        Return transmission
    End Function
    ''' <summary>
    ''' Returns the raw '*'- and '|'-delimited personal license data for an app code and user. A
    ''' body of at most one character means none.
    ''' </summary>
    Public Function GetLicenseDat(ByVal xcode As String, ByVal xuser As String) As String
        xuser = HttpUtility.UrlEncode(xuser)
        Dim Url As Object = Resources.StringTable.GetText14() + Resources.StringTable.GetText15() + xcode + Resources.StringTable.GetText16() + xuser
        Dim var As Net.HttpWebRequest = CType(WebRequest.Create(Url), Net.HttpWebRequest)
        Dim responce As System.Net.HttpWebResponse = var.GetResponse()
        Dim st As System.IO.Stream = responce.GetResponseStream()
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(st)
        Dim transmission As Object = sr.ReadToEnd()
        Return transmission
    End Function
    ''' <summary>
    ''' Returns the raw '*'-delimited app record that vendor, product, disabled flag and trial
    ''' length come from.
    ''' </summary>
    Public Function GetAppDat(ByVal xcode As String) As String
        Dim Url As Object = Resources.StringTable.GetText17() + Resources.StringTable.GetText15() + xcode
        Dim var As Net.HttpWebRequest = CType(WebRequest.Create(Url), Net.HttpWebRequest)
        Dim responce As System.Net.HttpWebResponse = var.GetResponse()
        Dim st As System.IO.Stream = responce.GetResponseStream()
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(st)
        Dim transmission As Object = sr.ReadToEnd()
        Return transmission
    End Function
    ''' <summary>
    ''' Returns the raw enterprise data: one '*'-delimited record, or several joined by '|'.
    ''' </summary>
    Public Function GetEnterpriseDat(ByVal xcode As String, ByVal xuser As String) As String
        xuser = HttpUtility.UrlEncode(xuser)
        Dim Url As Object = Resources.StringTable.GetText18() + Resources.StringTable.GetText15() + xcode + Resources.StringTable.GetText16() + xuser
        Dim var As Net.HttpWebRequest = CType(WebRequest.Create(Url), Net.HttpWebRequest)
        Dim responce As System.Net.HttpWebResponse = var.GetResponse()
        Dim st As System.IO.Stream = responce.GetResponseStream()
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(st)
        Dim transmission As Object = sr.ReadToEnd()
        Return transmission
    End Function
    ''' <summary>
    ''' Picks the logout endpoint from isEnterprise and always returns True whatever the server
    ''' replies.
    ''' </summary>
    Private Function LogUserOut(ByVal userid As Integer, ByVal devicenode As String)
        If result.isEnterprise = True Then
            EntLogUserOut(userid, devicenode)
        Else
            UserLogUserOut(userid, devicenode)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Sends entry 3 in place of the device node, where ReturnLicenseDetails sends the real node.
    ''' Does nothing when no license is held, and always returns True.
    ''' </summary>
    Public Function CloseLicenseSession()
        If result.isEnterprise Then
            If result.gotLicense Then EntLogUserOut(result.intID, Resources.StringTable.GetText3())
        Else
            If result.gotLicense Then UserLogUserOut(result.intID, Resources.StringTable.GetText3())
        End If
        Return True
    End Function
    ''' <summary>
    ''' Personal logout request: endpoint from entry 19, parameters named by entries 20 and 21.
    ''' Returns the response body, which every caller ignores.
    ''' </summary>
    Private Function UserLogUserOut(ByVal userid As Integer, ByVal devicenode As String) As String
        devicenode = HttpUtility.UrlEncode(devicenode)
        Dim Url As Object = Resources.StringTable.GetText19() + Resources.StringTable.GetText20() + CStr(userid) + Resources.StringTable.GetText21() + devicenode
        Dim var As Net.HttpWebRequest = CType(WebRequest.Create(Url), Net.HttpWebRequest)
        Dim responce As System.Net.HttpWebResponse = var.GetResponse()
        Dim st As System.IO.Stream = responce.GetResponseStream()
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(st)
        Dim transmission As Object = sr.ReadToEnd()
        Return transmission
    End Function
    ''' <summary>
    ''' Same request shape as UserLogUserOut, but against the endpoint in entry 22.
    ''' </summary>
    Private Function EntLogUserOut(ByVal userid As Integer, ByVal devicenode As String) As String
        devicenode = HttpUtility.UrlEncode(devicenode)
        Dim Url As Object = Resources.StringTable.GetText22() + Resources.StringTable.GetText20() + CStr(userid) + Resources.StringTable.GetText21() + devicenode
        Dim var As Net.HttpWebRequest = CType(WebRequest.Create(Url), Net.HttpWebRequest)
        Dim responce As System.Net.HttpWebResponse = var.GetResponse()
        Dim st As System.IO.Stream = responce.GetResponseStream()
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(st)
        Dim transmission As Object = sr.ReadToEnd()
        Return transmission
    End Function

    ''' <summary>
    ''' Checks refusals in order: no trial length, a running trial, a license, expired or enterprise
    ''' state, a previous trial, then a trial node already on the server. Each refusal shows or
    ''' stores a message and returns False. Otherwise it records a new trial and returns True.
    ''' </summary>
    Public Function ActivateTrial() As Boolean
        ' Also covers the case where no app record was received, since intTrialdef then stays 0.
        If result.intTrialdef = 0 Then
            If noMsgs = False Then
                MsgBox(Resources.StringTable.GetText23(), MsgBoxStyle.Critical, Resources.StringTable.GetText24())
            Else
                strMessages = Resources.StringTable.GetText23()
            End If

            Return False
        ElseIf result.isTrial Then
            If noMsgs = False Then
                MsgBox(Resources.StringTable.GetText25(), MsgBoxStyle.Critical, Resources.StringTable.GetText24())
            Else
                strMessages = Resources.StringTable.GetText25()
            End If

            Return False
        ElseIf result.gotLicense = True Or result.isExpired = True Or result.isEnterprise Then
            If noMsgs = False Then
                MsgBox(Resources.StringTable.GetText26(), MsgBoxStyle.Critical, Resources.StringTable.GetText24())
            Else
                strMessages = Resources.StringTable.GetText26()
            End If

            Return False
        ElseIf result.isExpired Then
            If noMsgs = False Then
                MsgBox(Resources.StringTable.GetText27(), MsgBoxStyle.Critical, Resources.StringTable.GetText24())
            Else
                strMessages = Resources.StringTable.GetText27()
            End If

            Return False
        ElseIf result.hadPreviousTrial Then
            If noMsgs = False Then
                MsgBox(Resources.StringTable.GetText26(), MsgBoxStyle.Critical, Resources.StringTable.GetText24())
            Else
                strMessages = Resources.StringTable.GetText26()
            End If

            Return False
        Else
            Dim userdat As String = ""
            ' Fetches fresh data instead of trusting result, so a trial saved since construction
            ' is still seen.
            userdat = GetLicenseDat(result.strAppCode, result.strUserEmail)
            If userdat.Length > 1 Then
                If CountCharacter(userdat, "|") = 1 Then
                    Dim userelements As String() = userdat.Split("*")
                    ' A non-empty trial node in field 8 means a trial was already started.
                    Dim usertnode As String = userelements(8).Replace(Resources.StringTable.GetText2(), Resources.StringTable.GetText3())
                    If usertnode.Length > 0 Then
                        If noMsgs = False Then
                            MsgBox(Resources.StringTable.GetText27(), MsgBoxStyle.Critical, Resources.StringTable.GetText24())
                        Else
                            strMessages = Resources.StringTable.GetText27()
                        End If

                        Return False
                    End If

                Else
                    Dim userlist As New List(Of UserLicense)
                    Dim userdats As String() = userdat.Split("|")
                    ' For list data, activation is refused when field 8 equals the user's email.
                    For Each udata As String In userdats
                        If udata.Contains(Resources.StringTable.GetText7()) Then
                            Dim userelements As String() = userdat.Split("*")
                            Dim usertnode As String = userelements(8).Replace(Resources.StringTable.GetText2(), Resources.StringTable.GetText3())
                            If usertnode.Length > 0 Then
                                If userelements(8) = result.strUserEmail Then
                                    If noMsgs = False Then
                                        MsgBox(Resources.StringTable.GetText27(), MsgBoxStyle.Critical, Resources.StringTable.GetText24())
                                    Else
                                        strMessages = Resources.StringTable.GetText27()
                                    End If
                                    Return False
                                End If

                            End If
                        End If
                    Next


                End If


            End If
            ' The server reply is ignored and result is not updated, so isTrial stays False until
            ' a new instance is built.
            SaveTrial()
            If noMsgs = False Then
                MsgBox(Resources.StringTable.GetText28(), MsgBoxStyle.Information, Resources.StringTable.GetText24())
            Else
                strMessages = Resources.StringTable.GetText28()
            End If
            Return True
        End If

    End Function
    ''' <summary>
    ''' The trial end is now plus intTrialdef days, written as year, month and day joined by entry 0
    ''' without zero padding. For example, month 3 is sent as 3, not 03.
    ''' </summary>
    Private Function SaveTrial() As String
        Dim newdate As Date = New Date
        newdate = Date.Now.AddDays(result.intTrialdef)
        Dim actualtrial As String = CStr(newdate.Year) & Resources.StringTable.GetText0() & CStr(newdate.Month) & Resources.StringTable.GetText0() & CStr(newdate.Day)
        ' App code, email, end date and device node are placed into the query as given.
        Dim Url As Object = Resources.StringTable.GetText29() + Resources.StringTable.GetText30() + result.strAppCode + Resources.StringTable.GetText16() + result.strUserEmail + Resources.StringTable.GetText31() + actualtrial + Resources.StringTable.GetText32() + result.strDeviceNode
        Dim var As Net.HttpWebRequest = CType(WebRequest.Create(Url), Net.HttpWebRequest)
        Dim responce As System.Net.HttpWebResponse = var.GetResponse()
        Dim st As System.IO.Stream = responce.GetResponseStream()
        Dim sr As System.IO.StreamReader = New System.IO.StreamReader(st)
        Dim transmission As Object = sr.ReadToEnd()
        Return transmission
    End Function
    ''' <summary>
    ''' Queries the WMI class named by entry 33 and returns property entry 35 of the first instance
    ''' whose property entry 34 is true. Returns an empty string when no instance qualifies.
    ''' </summary>
    Private Function GetProcessorID() As String
        Dim cpuinfo As String = String.Empty
        Dim mgtclass As New Management.ManagementClass(Resources.StringTable.GetText33())
        Dim cpus As Management.ManagementObjectCollection = mgtclass.GetInstances
        For Each cpu As Management.ManagementObject In cpus
            ' The empty-string test keeps only the first match on machines with several
            ' processors.
            If cpuinfo = String.Empty And CBool(cpu.Properties(Resources.StringTable.GetText34()).Value) Then
                cpuinfo = cpu.Properties(Resources.StringTable.GetText35()).Value.ToString
            End If
        Next
        Return cpuinfo
    End Function
    ''' <summary>
    ''' Same WMI pattern for the BIOS: property entry 37 of the first instance, or empty when there
    ''' is none. A null property value throws NullReferenceException on ToString.
    ''' </summary>
    Private Function GetBIOSSerial() As String
        Dim BIOSserial As String = String.Empty
        Dim bios As New Management.ManagementClass(Resources.StringTable.GetText36())
        Dim bio As Management.ManagementObjectCollection = bios.GetInstances
        For Each mo As Management.ManagementObject In bio
            If BIOSserial = String.Empty Then
                BIOSserial = mo.Properties(Resources.StringTable.GetText37()).Value.ToString
            End If
        Next
        Return BIOSserial
    End Function


End Class
End Namespace
