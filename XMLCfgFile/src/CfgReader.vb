' Keeps one XML configuration file shaped as configuration, section and key elements, and maps SQL
' connection, graph color and threshold properties onto keys of one section. The constructor loads
' the file into a shared XmlDocument. GetConfigInfo reads keys from that document through
' getKeyValue. WriteConfigFile pushes each property through the Boolean WriteConfigInfo, which
' edits a document and saves it to the file path. Each saving write runs on a fresh instance that
' rereads the file, so this instance's document is reloaded after all writes finish; errors are
' logged to the Windows event log instead of being thrown.
Imports System.Xml
Imports System.ComponentModel

''' <summary>
''' Callers set ConfigFileName to choose the section that WriteConfigFile fills, and PathConfigFile
''' names the file that every save goes to.
''' </summary>
Public Class CfgReader

    Private m As System.Reflection.MethodInfo
    ''' <summary>
    ''' Holds the parsed file; GetConfigInfo queries it, and it stays as first loaded until
    ''' WriteConfigFile reloads it.
    ''' </summary>
    Private Doc As New XmlDocument
    ''' <summary>
    ''' True only once a file has been read from disk; while it is False, GetConfigInfo answers with
    ''' the caller's default.
    ''' </summary>
    Private doesExist As Boolean
    ''' <summary>
    ''' Writes one entry to the named event log, registering AppName as a source the first time it
    ''' is seen; every other method reports its errors through here.
    ''' </summary>
    Private Sub WriteToEventLog(ByVal Entry As String, _
                                Optional ByVal AppName As String = "XMLCfgFile_SQLPulseRate", _
                                Optional ByVal EventType As EventLogEntryType = EventLogEntryType.Information, _
                                Optional ByVal LogName As String = "Application")
        'this is used to put events in the windows event log

        Dim objEventLog As New EventLog()

        ' The empty Catch drops the entry when the source can't be registered or written, so
        ' logging never throws back into the caller's own Catch block.
        Try

            'Register the App as an Event Source
            If Not EventLog.SourceExists(AppName) Then

                ' Creating a source normally needs administrative rights; without them this throws
                ' and the entry is lost.
                EventLog.CreateEventSource(AppName, LogName)

            End If

            objEventLog.Source = AppName

            ' WriteEntry is overloaded;  this is one
            ' of 10 ways to call it

            objEventLog.WriteEntry(Entry, EventType)

        Catch ex As Exception

        Finally

            ' Runs whether or not the write succeeded, releasing the log handle.
            objEventLog.Dispose()
            objEventLog = Nothing

        End Try

    End Sub
    ''' <summary>
    ''' Loads aFileName into Doc. For an empty name the logged entry is the constructor's method
    ''' name, .ctor, followed by ArgumentNullException, and execution still goes on to Load.
    ''' </summary>
    Sub New(ByVal aFileName As String)

        Try
            If aFileName Is Nothing Then
                WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString & "ArgumentNullException", "XMKCfgReader", EventLogEntryType.Error, "Application")
            End If
            If aFileName.Length = 0 Then
                WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString & "ArgumentNullException", "XMKCfgReader", EventLogEntryType.Error, "Application")
            End If
            Try
                ' Any load failure other than a missing file, such as malformed XML, goes to the
                ' general Catch and leaves the path unset and doesExist False.
                Doc.Load(aFileName)
                ' doesExist is set only after Load succeeds, and the path too but for a missing
                ' file. Until then GetConfigInfo returns the defaults.
                Me.mPathConfigFile = aFileName.ToString
                doesExist = True
            Catch ex As System.IO.FileNotFoundException
                ' A missing file starts as an empty configuration, which the first write creates.
                Doc.LoadXml("<configuration/>")
                Me.mPathConfigFile = aFileName.ToString
            Catch ex As Exception
                Me.WriteToEventLog(ex.ToString)
            End Try
        Catch ex As Exception
            Me.WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
        End Try
    End Sub

    ''' <summary>
    ''' Saves one key by opening a new CfgReader on aFileName, so each call rereads the file,
    ''' changes that instance's document and saves it; this instance's Doc is left as it was. A null
    ''' section or file name throws at the Length test and is logged.
    ''' </summary>
    Private Sub WriteConfigInfo(ByVal aSection As String, _
                                      ByVal aKey As String, _
                                      ByVal aValue As String, _
                                      ByVal aFileName As String)
        Try
            If aSection.Length = 0 Then
                Exit Sub
            End If
            If aFileName.Length = 0 Then
                Exit Sub
            End If
            ' Because each helper reloads the file, a key saved by the previous call is already
            ' present when the next call loads it.
            Dim tmpClass As New XMLCfgFile.CfgReader(aFileName)
            tmpClass.WriteConfigInfo(aSection, aKey, aValue)
            tmpClass = Nothing
        Catch ex As Exception
            Me.WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
        End Try
    End Sub

    ''' <summary>
    ''' Applies one change to Doc and saves the whole document, returning True after a save or when
    ''' there was nothing to remove. An empty key deletes the section, an empty value deletes the
    ''' key, and otherwise the key is created or overwritten. On an exception the Catch logs and
    ''' falls out of the function, which then yields the Boolean default False.
    ''' </summary>
    Private Function WriteConfigInfo(ByVal aSection As String, _
                                  ByVal aKey As String, _
                                  ByVal aValue As String) As Boolean

        Dim xNode1 As XmlNode = Nothing
        Dim xNode2 As XmlNode = Nothing
        Try
            'if section exists but aKey = "" then remove Node
            If aKey.Length = 0 Then
                ' Section and key go into the XPath unescaped, so they must form valid element
                ' names; every lookup here is an absolute path under a root named configuration.
                xNode1 = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection)
                If xNode1 Is Nothing Then
                    ' Nothing to delete counts as success and returns before the save, so the file
                    ' is left untouched.
                    Return True
                Else
                    xNode1.RemoveAll()
                    xNode2 = Doc.DocumentElement.SelectSingleNode("/configuration")
                    xNode2.RemoveChild(xNode1)
                End If
            Else
                'if key exists but aValue = "" then remove.
                If aValue.Length = 0 Then
                    xNode1 = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection)
                    If xNode1 Is Nothing Then
                        Return True
                    Else
                        xNode2 = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection & "/" & aKey)
                        If xNode2 Is Nothing Then
                            Return True
                        End If
                        ' RemoveChild returns the removed node, so Nothing here means the removal
                        ' failed and the document is not saved.
                        If (xNode1.RemoveChild(xNode2) Is Nothing) Then
                            Return False
                        End If
                    End If
                Else
                    'need to add key or replace value
                    xNode1 = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection & "/" & aKey)
                    ' Example: section Conn1, key svr and value HOST on an empty configuration
                    ' element find neither node, so both creations below run and the saved file
                    ' holds a Conn1 element containing svr with the text HOST.
                    If xNode1 Is Nothing Then
                        'try adding the section node.
                        xNode2 = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection)
                        If xNode2 Is Nothing Then
                            'add the section node to the config node
                            Dim xElement As XmlElement
                            xElement = Doc.CreateElement(aSection)
                            ' The new section is appended to whatever the root element is, while
                            ' the lookups above match only a root named configuration.
                            xNode2 = Doc.DocumentElement.AppendChild(xElement)
                            If xNode2 Is Nothing Then
                                Return False
                            End If
                            xElement = Doc.CreateElement(aKey)
                            xElement.InnerText = aValue
                            'This either adds the node or it generates an error and doesn't add the Node
                            If (xNode2.AppendChild(xElement) Is Nothing) Then
                                Return False
                            End If
                        Else
                            Dim xElement As XmlElement
                            xElement = Doc.CreateElement(aKey)
                            xElement.InnerText = aValue
                            ' The section exists but lacks the key, so only the key element is
                            ' added to it.
                            xNode2.AppendChild(xElement)
                        End If
                    Else
                        ' Assigning InnerText replaces any existing child nodes of the key with a
                        ' single text node.
                        xNode1.InnerText = aValue
                    End If
                End If
            End If
            ' Reached by every successful edit; the branches that found nothing to delete returned
            ' earlier without saving.
            Doc.Save(Me.mPathConfigFile)
            Return True
        Catch ex As Exception
            Me.WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
        End Try
    End Function
    ''' <summary>
    ''' Saves eight properties as keys of the section named by ConfigFileName in the file at
    ''' PathConfigFile. Because an empty value deletes its key, a property left at String.Empty
    ''' removes that key from the file. Database and PathToTempFolder are not written.
    ''' </summary>
    Public Sub WriteConfigFile()
        Try
            WriteConfigInfo(mConfigName, "svr", mServer, mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "uid", mLogin, mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "pwd", mPwd, mPathConfigFile.ToString)
            ' CStr of a Boolean gives True or False, so with the default mWinAuth the key nt is
            ' saved as True.
            WriteConfigInfo(mConfigName, "nt", CStr(mWinAuth), mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "bk", mGraphbkcolor, mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "glines", mGridlinescolor, mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "line", mGraphlinecolor, mPathConfigFile.ToString)
            WriteConfigInfo(mConfigName, "threshold", mThresholdValue, mPathConfigFile.ToString)
            ' The writes above went through instances of their own: this one reads the saved file.
            Doc.Load(mPathConfigFile)
            doesExist = True
        Catch ex As Exception
            Me.WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
        End Try
    End Sub
    Private mPathToTempbin As String = String.Empty
    <Category("Application"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Path To Temp Folder"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property PathToTempFolder() As String
        Get
            Return mPathToTempbin
        End Get
        Set(ByVal value As String)
            mPathToTempbin = value
        End Set
    End Property
    ''' <summary>
    ''' Default threshold, saved under the key threshold by WriteConfigFile; like every value here
    ''' it is held as text.
    ''' </summary>
    Private mThresholdValue As String = "90"
    <Category("Application"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Threshold Value for notification"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property ThresholdValue() As String
        Get
            Return Me.mThresholdValue
        End Get
        Set(ByVal Value As String)
            Me.mThresholdValue = Value
        End Set
    End Property
    ''' <summary>
    ''' Used by WriteConfigFile as the section element name, so it must be a valid XML name; an
    ''' empty name makes each write exit without saving.
    ''' </summary>
    Private mConfigName As String = String.Empty
    <Category("Application"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Name of the ConfigFile"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property ConfigFileName() As String
        Get
            Return mConfigName
        End Get
        Set(ByVal Value As String)
            mConfigName = Value
        End Set
    End Property

    ''' <summary>
    ''' Set by the constructor to the file it was given, whether or not that file existed; each save
    ''' and the reload in WriteConfigFile use it.
    ''' </summary>
    Private mPathConfigFile As String = String.Empty
    <Category("Application"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Path To Temp Folder"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property PathConfigFile() As String
        Get
            Return mPathConfigFile
        End Get
        Set(ByVal Value As String)
            mPathConfigFile = Value
        End Set
    End Property
    ''' <summary>
    ''' Not among the keys WriteConfigFile saves, so this value lives only in memory.
    ''' </summary>
    Private mDB As String = String.Empty
    <Category("SQL Connection"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Database"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property Database() As String
        Get
            Return mDB
        End Get
        Set(ByVal Value As String)
            mDB = Value
        End Set
    End Property
    Private mServer As String = String.Empty
    <Category("SQL Connection"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Name of the SQL Server"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property SQLServer() As String
        Get
            Return mServer
        End Get
        Set(ByVal Value As String)
            mServer = Value
        End Set
    End Property
    Private mLogin As String = String.Empty
    <Category("SQL Connection"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("SQL login"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property Login() As String
        Get
            Return mLogin
        End Get
        Set(ByVal Value As String)
            mLogin = Value
        End Set
    End Property
    ''' <summary>
    ''' WriteConfigFile writes this to the file as plain text under the key pwd.
    ''' </summary>
    Private mPwd As String = String.Empty
    <Category("SQL Connection"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("SQL Password"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property Password() As String
        Get
            Return mPwd
        End Get
        Set(ByVal Value As String)
            mPwd = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as True, unlike the other settings, which start empty or at the threshold default.
    ''' </summary>
    Private mWinAuth As Boolean = True
    <Category("SQL Connection"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Use Windows Auth"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property UseWinAuth() As Boolean
        Get
            Return mWinAuth
        End Get
        Set(ByVal Value As Boolean)
            mWinAuth = Value
        End Set
    End Property
    ''' <summary>
    ''' Kept as text; WriteConfigFile saves it under the key bk, the grid color under glines and the
    ''' line color under line.
    ''' </summary>
    Private mGraphbkcolor As String = String.Empty
    <Category("Graph Color"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Color of background of Graph"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property GraphBackColor() As String
        Get
            Return mGraphbkcolor
        End Get
        Set(ByVal Value As String)
            mGraphbkcolor = Value
        End Set
    End Property
    Private mGridlinescolor As String = String.Empty
    <Category("Graph Color"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Color of grid"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property GridLineColor() As String
        Get
            Return mGridlinescolor
        End Get
        Set(ByVal Value As String)
            mGridlinescolor = Value
        End Set
    End Property
    Private mGraphlinecolor As String = String.Empty
    <Category("Graph Color"), _
        DefaultValue(""), _
        Bindable(False), _
        Browsable(True), _
        Description("Color of grid"), _
        DesignOnly(False), _
        [ReadOnly](False)> _
    Public Property GraphLineColor() As String
        Get
            Return mGraphlinecolor
        End Get
        Set(ByVal Value As String)
            mGraphlinecolor = Value
        End Set
    End Property

    'read only values
    'To use these values = theInstanceOfTheClass.GetConfigInfo("Graph Color","Graph BackColor","RED")
    'will return the value of the key
    'to default to "RED" we use "RED" as the aDefaultValue parameter
    Public Function GetConfigInfo(ByVal aSection As String, _
                                   ByVal aKey As String, _
                                   ByVal aDefaultValue As String) As String
        ' Reads Doc directly and never the properties, so values saved by WriteConfigFile show up
        ' here only after its reload.
        Try
            ' With no file loaded the default answers. An empty section or key returns an empty
            ' string.
            If Me.doesExist = False Then
                Return aDefaultValue
            End If
            ' A null section or key throws here and goes to the Catch, which returns the default.
            If aSection.Length = 0 Then
                Return String.Empty
            End If
            If aKey.Length = 0 Then
                Return String.Empty
            End If
            ' A failed lookup, such as a section name that is no valid XPath, is logged and
            ' answered with the default.
            Return getKeyValue(aSection, aKey, aDefaultValue).ToString
        Catch ex As Exception
            Me.WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
            Return aDefaultValue
        End Try
    End Function
    ''' <summary>
    ''' Reads the node at /configuration/aSection/aKey and returns its InnerText, which joins the
    ''' text of any nested elements; a missing node gives aDefaultValue. Example: when Conn1 holds
    ''' svr with the text HOST, Conn1 and svr give HOST, while Conn1 and uid give the default.
    ''' </summary>
    Private Function getKeyValue(ByVal aSection As String, _
                                  ByVal aKey As String, _
                                  ByVal aDefaultValue As String) As String
        Try
            Dim xNode As XmlNode = Doc.DocumentElement.SelectSingleNode("/configuration/" & aSection & "/" & aKey)
            If xNode Is Nothing Then
                Return aDefaultValue
            Else
                Return xNode.InnerText
            End If
        Catch ex As Exception
            ' This Catch handles its own lookup errors, so the Catch in GetConfigInfo only sees
            ' errors raised before this call.
            Me.WriteToEventLog(System.Reflection.MethodBase.GetCurrentMethod.Name.ToString & ex.ToString, "XMKCfgReader", EventLogEntryType.Error, "Application")
            Return aDefaultValue
        End Try
    End Function

End Class
