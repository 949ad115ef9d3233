' Keeps a list of device models, each tagged with a type (SA or TS in the text) and a DLL name,
' and saves it to or loads it from DeviceInfo.cnf in a settable folder. Read replaces the list
' from the [DeviceInfo] section and Write overwrites the file from the list, so the lookups see
' only what Read or callers have put in the list. Lookups scan the list in order. Option Compare
' Text makes the model-name match in GetDeviceType and the type-name match in Read ignore case.
Option Compare Text

Imports System.IO
Public Class DeviceInfo
    Public Const FileName = "DeviceInfo.cnf"

    Public Enum DeviceTypeIndex As Integer
        None = 0
        Sa = 1
        Ts = 2
        Nbm = 3
        Unknown = None
    End Enum

    Private PathValue As String = ApplicationInfo.ExecSystemFolder
    Public DeviceList As New List(Of DeviceInfoItem)

    Public Property Path() As String
        Get
            Return PathValue
        End Get
        Set(ByVal Value As String)
            PathValue = Value
        End Set
    End Property

    Public ReadOnly Property FileFullName() As String
        Get
            ' Joins folder and name with a backslash, so a Path of "cfg" gives
            ' "cfg\DeviceInfo.cnf".
            Return String.Format("{0}\{1}", Me.PathValue, FileName)
        End Get
    End Property

    ''' <summary>
    ''' Default property: indexing the object with a model name, as info("X"), returns this. A model
    ''' not in the list has type None and so gives False.
    ''' </summary>
    Default Public ReadOnly Property IsSa(ByVal model As String) As Boolean
        Get
            Dim tf As Boolean = False
            If Me.GetDeviceType(model) <> DeviceTypeIndex.Sa Then
                tf = False
            Else
                tf = True
            End If
            Return tf
        End Get
    End Property

    Public ReadOnly Property IsTs(ByVal model As String) As Boolean
        Get
            Dim tf As Boolean = False
            If Me.GetDeviceType(model) <> DeviceTypeIndex.Ts Then
                tf = False
            Else
                tf = True
            End If
            Return tf
        End Get
    End Property

    ''' <summary>
    ''' Replaces the list with clones of the source's items, so later edits to either object's items
    ''' do not reach the other.
    ''' </summary>
    Public Sub CopyFrom(ByVal Info As DeviceInfo)
        Me.PathValue = Info.PathValue
        Me.DeviceList.Clear()
        For ii As Integer = 0 To Info.DeviceList.Count - 1
            Me.DeviceList.Add(Info.DeviceList.Item(ii).Clone())
        Next
    End Sub

    ''' <summary>
    ''' Overwrites the file in the system default encoding. Returns 0 on success or the Err number
    ''' of the caught exception, and the writer is closed in Finally even when a write fails.
    ''' </summary>
    Public Function Write() As Integer
        Dim RstErr As Integer = 0
        Dim Writer As StreamWriter = Nothing
        Try
            Writer = New StreamWriter(Me.FileFullName, False, System.Text.Encoding.Default)

            '寫入 [DeviceInfo]
            Writer.WriteLine("[DeviceInfo]")
            ' TypeIndex is written by its enum name, such as Sa, which Read accepts as SA because
            ' its Select Case ignores case. Nbm entries are written, but Read skips them.
            For Each Info As DeviceInfoItem In Me.DeviceList
                '<DeviceTypeIndex>, <ModelName>, <DllName>
                Writer.WriteLine(
                      "{0}, {1}, {2}",
                        Info.TypeIndex,
                        Info.ModelName,
                        Info.DllName)
            Next

        Catch ex As Exception
            RstErr = Err.Number
        Finally
            If Writer IsNot Nothing Then Writer.Close()
        End Try
        Return RstErr
    End Function

    ''' <summary>
    ''' The list is cleared first, so after a failure it holds only the entries read before the
    ''' error. The exception message goes to ErrMsg and the Err number is returned, or 0 on success.
    ''' </summary>
    Public Function Read(Optional ByRef ErrMsg As String = "") As Integer
        Dim RstErr As Integer = 0
        Dim Reader As StreamReader = Nothing
        Me.DeviceList.Clear()
        Try
            Dim SectionName As String = ""
            '開啟檔案讀取參數
            Reader = New StreamReader(Me.FileFullName, System.Text.Encoding.Default)
            Do While True
                Dim ReadingLine As String = Reader.ReadLine()
                If ReadingLine Is Nothing Then Exit Do
                ReadingLine = ReadingLine.Trim()

                '檢查是否為空白行
                If ReadingLine.Length = 0 Then Continue Do
                '檢查是否為註解行
                If ReadingLine.StartsWith("#") Then Continue Do

                '檢查是否為一個新的 Section 字串
                If ReadingLine.StartsWith("[") And ReadingLine.EndsWith("]") Then
                    '如果是一個新的 Section
                    '取得新的 Section 字串
                    SectionName = ReadingLine.Substring(1, ReadingLine.Length() - 2)
                Else
                    Dim Structured_OK As Boolean = True

                    Dim ReadingLineAry() As String = ReadingLine.Split(","c)
                    ' A line with fewer than three comma-separated fields is rejected. Fields
                    ' after the third are ignored, so a model name containing a comma would be
                    ' split.
                    If ReadingLineAry.GetUpperBound(0) < 2 Then Structured_OK = False

                    'Each item is: <DeviceTypeIndex>, <ModelName>, <DllName>
                    If Structured_OK = True Then
                        '檢查結構是否為正確的
                        Select Case SectionName.CompareTo("DeviceInfo")
                            ' String.CompareTo is not governed by Option Compare Text, so only a
                            ' header spelled exactly [DeviceInfo] enables entries. Lines before
                            ' any header have an empty section name and are dropped.
                            Case 0
                                Dim s1 As String = ReadingLineAry(0).Trim()    'DeviceIndex
                                Dim s2 As String = ReadingLineAry(1).Trim()    'ModelName
                                Dim s3 As String = ReadingLineAry(2).Trim()    'DllName
                                '檢查 DeviceIndex
                                Dim ThisDeviceIndex As DeviceTypeIndex = DeviceTypeIndex.None
                                ' Only SA and TS, in any case, give a type. Other names leave None
                                ' and the line is discarded.
                                Select Case s1
                                    Case "SA"
                                        ThisDeviceIndex = DeviceTypeIndex.Sa
                                    Case "TS"
                                        ThisDeviceIndex = DeviceTypeIndex.Ts
                                End Select
                                If ThisDeviceIndex <> DeviceTypeIndex.None Then
                                    '建立一個新的物件，獲取欄位數值
                                    Dim ThisDevice As New DeviceInfoItem(ThisDeviceIndex, s2, s3)
                                    '將此新元件新增至清單中
                                    Me.DeviceList.Add(ThisDevice)
                                End If
                        End Select
                    End If 'Structured_OK

                End If
            Loop

        Catch ex As Exception
            ErrMsg = ex.Message
            RstErr = Err.Number
        Finally
            If Reader IsNot Nothing Then Reader.Close()
        End Try

        Return RstErr
    End Function

    ''' <summary>
    ''' Returns the type of the first entry whose model matches, ignoring case. It returns None when
    ''' no entry matches or the list is empty.
    ''' </summary>
    Public Function GetDeviceType(ByVal Model As String) As DeviceTypeIndex
        Dim Rst As DeviceTypeIndex = DeviceTypeIndex.None
        For Each Info In Me.DeviceList
            If Info.ModelName = Model Then
                Rst = Info.TypeIndex
                Return Rst
            End If
        Next
        Return Rst
    End Function

    ''' <summary>
    ''' Returns the model names of SA entries in list order, with duplicates kept, or an empty
    ''' array. TsModel does the same for TS.
    ''' </summary>
    Public Function SaModel() As String()
        Dim ArrayList As New List(Of String)
        For Each Info In Me.DeviceList
            If Info.TypeIndex = DeviceTypeIndex.Sa Then
                ArrayList.Add(Info.ModelName)
            End If
        Next
        Return ArrayList.ToArray()
    End Function

    Public Function TsModel() As String()
        Dim ArrayList As New List(Of String)
        For Each Info In Me.DeviceList
            If Info.TypeIndex = DeviceTypeIndex.Ts Then
                ArrayList.Add(Info.ModelName)
            End If
        Next
        Return ArrayList.ToArray()
    End Function
End Class

''' <summary>
''' Plain holder for one list entry. The parameterless constructor starts it as None with empty
''' names, and Clone builds a new item through CopyFrom.
''' </summary>
Public Class DeviceInfoItem
    Public TypeIndex As DeviceInfo.DeviceTypeIndex
    Public ModelName As String
    Public DllName As String

    Public Sub New()
        Me.Clear()
    End Sub
    Public Sub New(ByVal type As DeviceInfo.DeviceTypeIndex, ByVal model As String, ByVal dll As String)
        Me.TypeIndex = type
        Me.ModelName = model
        Me.DllName = dll
    End Sub

    Public Sub New(ByVal obj As DeviceInfoItem)
        Me.TypeIndex = obj.TypeIndex
        Me.ModelName = obj.ModelName
        Me.DllName = obj.DllName
    End Sub

    Public Sub Clear()
        TypeIndex = DeviceInfo.DeviceTypeIndex.None
        ModelName = ""
        DllName = ""
    End Sub

    Public Sub CopyFrom(ByVal obj As DeviceInfoItem)
        Me.TypeIndex = obj.TypeIndex
        Me.ModelName = obj.ModelName
        Me.DllName = obj.DllName
    End Sub

    Public Function Clone() As DeviceInfoItem
        Dim obj As New DeviceInfoItem
        obj.CopyFrom(Me)
        Return obj
    End Function
End Class
