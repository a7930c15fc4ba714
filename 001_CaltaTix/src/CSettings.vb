' Keeps string settings in memory as a Hashtable and persists them to one binary file. Reads and
' writes go through the string indexer, which trims on write and returns an empty string for
' missing or null entries. Load deserializes the file through a restricted binder, optionally
' passes each key and value through CQcode.Decode, and merges them into the table. It accepts the
' result only when the stored version marker matches; Save does the reverse and adds the marker
' first.
Option Strict On
Imports System.Runtime.Serialization
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.IO


Class CSettings
    Inherits Hashtable

    ''' <summary>
    ''' The marker is stored like any other setting, so with encryption on it is also encoded in the
    ''' file and decoded before Load compares it.
    ''' </summary>
    Private Const FILE_VERSION_KEY As String = "CSettingsFileVersion"
    Private Const FILE_VERSION_VALUE As String = "1.0"

    Private mPath_str As String  ' config file path
    ''' <summary>
    ''' Fixed by the constructor; it decides whether Load and Save pass every key and value through
    ''' CQcode.
    ''' </summary>
    Private mCrypted_bool As Boolean


    Public Shared Trace_obj As New TraceSwitch("CSettings", "CSettings")    ' trace switch for this class


    ' ---------------------------------------
    '   constructors
    ' ---------------------------------------
    Public Sub New()
        mCrypted_bool = False
        init()
    End Sub

    Public Sub New(ByVal crypted_bool As Boolean)
        mCrypted_bool = crypted_bool
        init()
    End Sub

    Private Sub init()

        ' The default path is the application base directory plus the entry assembly name, so an
        ' entry assembly named Tool gets Tool.dat in its own folder.
        mPath_str = AppDomain.CurrentDomain.BaseDirectory
        mPath_str &= Reflection.Assembly.GetEntryAssembly.GetName.Name & ".dat"

    End Sub

    ' ---------------------------------------
    '   public properties
    ' ---------------------------------------
    Public Property Path() As String
        Get
            Return mPath_str
        End Get
        Set(ByVal Value As String)
            mPath_str = Value
        End Set
    End Property

    ''' <summary>
    ''' Shadows the Hashtable indexer for string keys. Get returns an empty string when the key is
    ''' absent or its value is null or empty, so callers never see Nothing. Set trims the value, so
    ''' "  a  " is stored as "a".
    ''' </summary>
    Default Public Overloads Property Item(ByVal key_str As String) As String
        Get
            Dim value_str As String = ""

            If MyBase.ContainsKey(key_str) Then

                value_str = DirectCast(MyBase.Item(key_str), String)
                If String.IsNullOrEmpty(value_str) Then value_str = ""
            End If

            Return value_str
        End Get
        Set(ByVal Value As String)

            MyBase.Item(key_str) = Trim(Value)

        End Set
    End Property



    ''' <summary>
    ''' Same as the indexer, for callers that prefer a named property.
    ''' </summary>
    Public Property Key(ByVal key_str As String) As String
        Get
            Return Item(key_str)
        End Get
        Set(ByVal Value As String)
            Item(key_str) = Value
        End Set
    End Property


    ' ---------------------------------------
    '   public methods
    ' ---------------------------------------
    Public Function Load() As Boolean

        Return load_data()

    End Function

    Public Function Save() As Boolean

        Return save_data()

    End Function

    ' ---------------------------------------
    '   privata methods
    ' ---------------------------------------
    Private Function load_data() As Boolean

        ' Stays False unless the version marker matches, and the outer Finally then clears the
        ' whole table, including entries that were there before Load.
        Dim operation As Boolean = False

        Dim de As IDictionaryEnumerator
        Dim key_str As String
        Dim value_str As String
        Dim h As Hashtable = Nothing

        Try

            Dim stream As New FileStream(mPath_str, FileMode.Open, FileAccess.Read, FileShare.Read)

            Try

                Dim formatter As New BinaryFormatter()
                ' The binder limits deserialization to Hashtable and String. Any other type
                ' throws, which lands in the inner Catch and leaves the result False.
                formatter.Binder = New SettingsBinder()

                h = CType(formatter.Deserialize(stream), Hashtable)

                de = h.GetEnumerator

                Do While de.MoveNext

                    If mCrypted_bool Then

                        key_str = CQcode.Decode(CStr(de.Key), 0)
                        value_str = CQcode.Decode(CStr(de.Value), 0)

                    Else

                        key_str = CStr(de.Key)
                        value_str = CStr(de.Value)

                    End If

                    ' Entries are merged into the existing table, so keys already present but
                    ' absent from the file survive a successful load.
                    MyBase.Item(key_str) = value_str

                Loop


                If MyBase.ContainsKey(FILE_VERSION_KEY) Then

                    ' A file without the marker, or with a different value, counts as a failed
                    ' load even though its entries were already copied in.
                    operation = (CStr(MyBase.Item(FILE_VERSION_KEY)) = FILE_VERSION_VALUE)
                End If

            Catch ex As Exception
            Finally
                stream.Close()
            End Try

        Catch ex As Exception
        Finally
            If Not operation Then MyBase.Clear()
        End Try

        Return operation

    End Function

    Private Function save_data() As Boolean

        Dim operation As Boolean = False

        ' The marker is added before the copy, so each file written here carries the value that
        ' Load checks for.
        If Not MyBase.ContainsKey(FILE_VERSION_KEY) Then MyBase.Item(FILE_VERSION_KEY) = FILE_VERSION_VALUE

        Try

            Dim stream As New FileStream(mPath_str, FileMode.Create, FileAccess.Write, FileShare.None)

            Try

                ' A separate table of plain strings is serialized. Null values are written as
                ' empty strings, and every key and value is encoded when encryption is on.
                Dim s As New Hashtable
                Dim de As IDictionaryEnumerator = MyBase.GetEnumerator
                Dim key_str As String
                Dim value_str As String

                Do While de.MoveNext

                    If mCrypted_bool Then

                        key_str = CQcode.Encode(CStr(de.Key), 0)
                        If Not de.Value Is Nothing Then
                            value_str = CQcode.Encode(CStr(de.Value), 0)
                        Else
                            value_str = ""
                        End If

                    Else

                        key_str = CStr(de.Key)
                        If Not de.Value Is Nothing Then
                            value_str = CStr(de.Value)
                        Else
                            value_str = ""
                        End If

                    End If

                    s.Item(key_str) = value_str

                Loop

                Dim formatter As New BinaryFormatter()

                Try

                    formatter.Serialize(stream, s)

                    ' Becomes True only once Serialize returns; errors while opening the file or
                    ' writing it are swallowed and reported as False.
                    operation = True

                Catch ex As Exception
                End Try

            Catch ex As Exception
            Finally
                stream.Close()
            End Try

        Catch ex As Exception
        End Try

        Return operation

    End Function

    ' only the settings table itself may be read back from the file
    Private NotInheritable Class SettingsBinder
        Inherits SerializationBinder

        ''' <summary>
        ''' The assembly name is not checked; only the full type name decides.
        ''' </summary>
        Public Overrides Function BindToType(ByVal assemblyName As String, ByVal typeName As String) As Type
            If typeName = GetType(Hashtable).FullName Then Return GetType(Hashtable)
            If typeName = GetType(String).FullName Then Return GetType(String)
            Throw New SerializationException("unexpected type in settings file: " & typeName)
        End Function
    End Class

End Class
