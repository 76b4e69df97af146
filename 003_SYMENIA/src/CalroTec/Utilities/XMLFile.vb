' Saves an object as an XML file and loads it back. Read deserializes a file or stream into a new
' instance of the runtime type and copies its members into the current object. Write serializes to
' a side file named with a trailing "c" and then copies that file over the target. Both hold the
' shared Conversion.ConversionLock, swap in a thread culture with a new NumberFormatInfo, and
' restore the saved culture when done. Derived classes hook in by overriding MemberCopy, Validate
' and the load and write methods. FixedArray3 and FixedBitArray3 are small value-type containers
' with exactly three indexed slots.
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Threading
Imports System.Globalization
Imports NLog
Imports System.IO

Namespace CalroTec.Utilities

    ''' <summary>
    ''' File that can be read and written.
    ''' </summary>
    <Serializable()> _
    Public Class XMLFile
        Implements ICloneable

#Region "-Constructors-"

        ''' <summary>
        ''' This call runs under the same shared lock that guards reading and writing.
        ''' </summary>
        Public Sub New()

            SyncLock Conversion.ConversionLock
                Conversion.Array1DToString(New List(Of Integer), -1)
            End SyncLock

        End Sub

        Public Sub New(xf As XMLFile)

            SyncLock Conversion.ConversionLock
                Conversion.Array1DToString(New List(Of Integer), -1)

                ' Monitor locks are re-entrant for the same thread, so MemberCopy can call methods
                ' that take this lock again.
                MemberCopy(xf)
            End SyncLock

        End Sub

#End Region

#Region "-Data Members-"

        ' File Members
        Private _notSaved As Boolean = True  ' True if file needs saving.

        ' part of a hack to make sure internal numbers are kept internal.
        Private Shared _userCulture As CultureInfo

#End Region

#Region "-Methods-"

        ''' <summary>
        ''' Goes through the copy constructor, so MemberCopy and its overrides decide which members
        ''' are cloned; the result is always a base XMLFile unless a derived class overrides Clone.
        ''' </summary>
        Public Overridable Function Clone() As Object Implements ICloneable.Clone
            Return New XMLFile(Me)
        End Function

        ''' <summary>
        ''' Caches one XmlSerializer per type in the AppDomain's data slots, keyed by the type's
        ''' name, so later calls reuse it instead of building a new one.
        ''' </summary>
        Protected Shared Function GetXmlSerializer(ByVal type As Type) As XmlSerializer
            Dim appDomain As AppDomain = AppDomain.CurrentDomain
            Dim keyName As String = String.Format(CultureInfo.InvariantCulture, "CachedXmlSerializer:{0}", type)
            Dim xmlSerializer As XmlSerializer = CType(appDomain.GetData(keyName), XmlSerializer)
            If xmlSerializer Is Nothing Then
                xmlSerializer = New XmlSerializer(type)
                appDomain.SetData(keyName, xmlSerializer)
            End If
            Return xmlSerializer
        End Function


        ''' <summary>
        ''' When a stream is passed it is read instead of the file, and fileName is then used only
        ''' in log text.
        ''' </summary>
        Public Sub Read(ByVal fileName As String, Optional ByVal stream As Stream = Nothing)
            Try
                Monitor.Enter(Conversion.ConversionLock)

                ' _userCulture is Shared but is assigned only while the lock is held, so the
                ' Finally block restores the culture saved by this same call.
                _userCulture = CultureInfo.CurrentCulture

                ' check for existance of file.
                If stream Is Nothing AndAlso Not File.Exists(fileName) Then
                    Throw New FileNotFoundException(GlobalSettings.Language.Translate("FileDoesNotExist") & " " & fileName, fileName)
                End If

                ' hack to set the current thread culture to avoid issues with numbering
                Dim curCulture As CultureInfo = CType(Threading.Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                ' A new NumberFormatInfo formats numbers the same way in every culture, so
                ' decimals use a period whatever the user's locale.
                curCulture.NumberFormat = New NumberFormatInfo
                Threading.Thread.CurrentThread.CurrentCulture = curCulture

                ' read the file
                Dim watch As New Stopwatch()
                watch.Start()
                ' Returns a separate object; this instance changes only at the MemberCopy call
                ' below, so a failed deserialization leaves its members unchanged.
                Dim member As Object = LoadAndUpgradeFile(fileName, stream)
                Dim Logger As Logger = NLog.LogManager.GetCurrentClassLogger()
                Logger.Info("Reading and deserializing {0} took {1} ms.", fileName, watch.ElapsedMilliseconds)

                ' copy members
                MemberCopy(member)

                ' Validate the file
                Validate()

                ' A completed read leaves the object in the saved state.
                MarkAsSaved()

            Finally
                'Return the current thread culture to the user culture
                Threading.Thread.CurrentThread.CurrentCulture = _userCulture
                Monitor.Exit(Conversion.ConversionLock)
            End Try
        End Sub 'Read

        ''' <summary>
        ''' Validate runs before anything is written, so an exception from it leaves the existing
        ''' file untouched.
        ''' </summary>
        Public Sub Write(ByVal fileName As String)

            Try
                Monitor.Enter(Conversion.ConversionLock)
                _userCulture = CultureInfo.CurrentCulture
                ' validate the file
                Validate()

                ' hack to set the current thread culture to avoid issues with numbering
                Dim curCulture As CultureInfo = CType(Threading.Thread.CurrentThread.CurrentCulture.Clone(), CultureInfo)
                curCulture.NumberFormat = New NumberFormatInfo
                Threading.Thread.CurrentThread.CurrentCulture = curCulture

                ' write the file
                UpgradeAndWriteFile(fileName & "c")

                ' The target is replaced only after the "c" file has been written in full, so a
                ' serialization error leaves the previous file in place; the delete comes first
                ' because File.Copy without overwrite throws when the target exists.
                If IO.File.Exists(fileName) Then IO.File.Delete(fileName)
                IO.File.Copy(fileName & "c", fileName)
                MarkAsSaved()

                ' Errors while deleting the side file are ignored, because the saved file is
                ' already in place by then.
                SYMENIAUtilities.Miscelllaneous.WaitForFile(fileName + "c")
                Try
                    File.Delete(fileName + "c")
                Catch e As Exception

                End Try
            Finally
                ' Covers the failure paths, where the side file may still be on disk.
                If File.Exists(fileName + "c") Then
                    SYMENIAUtilities.Miscelllaneous.WaitForFile(fileName + "c")
                    Try
                        File.Delete(fileName + "c")
                    Catch e As Exception

                    End Try
                End If
                'Return the current thread culture to the user culture
                Threading.Thread.CurrentThread.CurrentCulture = _userCulture
                Monitor.Exit(Conversion.ConversionLock)
            End Try
        End Sub 'Write

        ''' <summary>
        ''' The base version deserializes as the runtime type of Me, so the XML root must match that
        ''' type; derived classes can override this.
        ''' </summary>
        Protected Overridable Function LoadAndUpgradeFile(ByVal fileName As String, Optional ByVal stream As Stream = Nothing) As Object
            Dim xmlReader As XmlTextReader = Nothing

            Try
                Monitor.Enter(Conversion.ConversionLock)
                ' read the file -- in a temporary array
                Dim watch As New Stopwatch()
                watch.Start()

                If stream IsNot Nothing Then
                    xmlReader = New XmlTextReader(stream)
                Else
                    xmlReader = New XmlTextReader(fileName)
                End If
                ' With no resolver, external resources the document refers to, such as DTDs, are
                ' not fetched.
                xmlReader.XmlResolver = Nothing

                Dim xmlSerZeroThree As New XmlSerializer(Me.GetType)
                Dim member As Object = xmlSerZeroThree.Deserialize(xmlReader)

                Dim Logger As Logger = NLog.LogManager.GetCurrentClassLogger()
                ' The elapsed time is logged here and again by Read, which wraps this call.
                Logger.Info("Reading and deserializing {0} took {1} ms.", fileName, watch.ElapsedMilliseconds)

                Return member
            Finally
                If xmlReader IsNot Nothing Then
                    xmlReader.Close()
                End If
                Monitor.Exit(Conversion.ConversionLock)
            End Try

        End Function

        ''' <summary>
        ''' Serializes using the runtime type of Me, so public members added by a derived class are
        ''' written too.
        ''' </summary>
        Protected Overridable Sub UpgradeAndWriteFile(ByVal fileName As String)

            Dim xw As XmlTextWriter = Nothing

            Try
                Monitor.Enter(Conversion.ConversionLock)

                ' write the file 
                xw = New XmlTextWriter(fileName, Nothing)

                Dim xmlSerThree As New XmlSerializer(Me.GetType)
                xmlSerThree.Serialize(xw, Me)

            Finally

                If xw IsNot Nothing Then
                    xw.Close()
                End If
                Monitor.Exit(Conversion.ConversionLock)

            End Try

        End Sub 'Write

        ''' <summary>
        ''' return true if the file needs saving.
        ''' </summary>
        Public Overridable Function NeedsSaving() As Boolean

            Return _notSaved

        End Function

        Public Overridable Sub MarkAsSaved()

            _notSaved = False

        End Sub


        ''' <summary>
        ''' Returns early when given itself; the cast throws InvalidCastException for any object
        ''' that is not an XMLFile, and derived overrides copy their own state.
        ''' </summary>
        Public Overridable Sub MemberCopy(ByVal obj As Object)

            If ReferenceEquals(Me, obj) Then Exit Sub

            Dim other As XMLFile = DirectCast(obj, XMLFile)

        End Sub 'MemberCopy

        ''' <summary>
        ''' Called after every read and before every write; the base version accepts anything.
        ''' </summary>
        Public Overridable Sub Validate()

        End Sub

#End Region

    End Class

    ''' <summary>
    ''' Three reference-typed slots with value semantics: assigning a FixedArray3 copies the three
    ''' references, so setting a slot on the copy leaves the original unchanged. An empty slot holds
    ''' Nothing.
    ''' </summary>
    Public Structure FixedArray3(Of T As Class)
        Implements IEnumerable(Of T)

#Region "-Public-"

        ''' <summary>
        ''' The enumerator walks a snapshot that skips empty slots; for example, (a, Nothing, c)
        ''' yields a, then c. Changes made during enumeration do not affect it.
        ''' </summary>
        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of T) Implements System.Collections.Generic.IEnumerable(Of T).GetEnumerator
            Dim tempArray As New List(Of T)
            For i As Integer = 0 To 2
                If Me(i) IsNot Nothing Then tempArray.Add(Me(i))
            Next
            Return tempArray.GetEnumerator
        End Function

        Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

        ''' <summary>
        ''' Empty slots are skipped, so Contains(Nothing) is always False; each comparison uses the
        ''' stored item's Equals.
        ''' </summary>
        Public Function Contains(ByVal value As T) As Boolean
            Dim i As Integer = 0
            Do
                If Not Me(i) Is Nothing AndAlso Me(i).Equals(value) Then
                    Return True
                End If
                i = i + 1
            Loop While i <= 2


            Return False
        End Function

        ''' <summary>
        ''' Returns the lowest matching slot, or -1; searching for Nothing also gives -1.
        ''' </summary>
        Public Function IndexOf(ByVal value As T) As Integer

            Dim i As Integer = 0
            Do
                If Me(i) IsNot Nothing AndAlso Me(i).Equals(value) Then
                    Return i
                End If
                i = i + 1
            Loop While i <= 2


            Return -1

        End Function

        Public Sub Clear()
            x0 = Nothing
            x1 = Nothing
            x2 = Nothing
        End Sub

        ''' <summary>
        ''' Empties every slot whose item equals value, not just the first one.
        ''' </summary>
        Public Sub Clear(ByVal value As T)
            For i As Integer = 0 To 2
                If Not Me(i) Is Nothing AndAlso Me(i).Equals(value) Then Me(i) = Nothing
            Next
        End Sub

#End Region

#Region "-Data Members-"

        Public x0 As T
        Public x1 As T
        Public x2 As T

        ''' <summary>
        ''' Only indices 0, 1 and 2 are valid; any other index throws IndexOutOfRangeException on
        ''' both get and set.
        ''' </summary>
        Default Public Property Item(ByVal index As Integer) As T

            Get
                Select Case index
                    Case 0 : Return x0
                    Case 1 : Return x1
                    Case 2 : Return x2
                    Case Else : Throw New IndexOutOfRangeException()
                End Select
            End Get
            Set(ByVal value As T)
                Select Case index
                    Case 0 : x0 = value
                    Case 1 : x1 = value
                    Case 2 : x2 = value
                    Case Else : Throw New IndexOutOfRangeException()
                End Select
            End Set
        End Property

#End Region

    End Structure

    ''' <summary>
    ''' Three Boolean flags with value semantics and the same indexed access as FixedArray3;
    ''' enumeration always yields all three.
    ''' </summary>
    Public Structure FixedBitArray3
        Implements IEnumerable(Of Boolean)

#Region "-Public-"

        Public Function GetEnumerator() As System.Collections.Generic.IEnumerator(Of Boolean) Implements System.Collections.Generic.IEnumerable(Of Boolean).GetEnumerator
            Dim tempArray As New List(Of Boolean)
            For i As Integer = 0 To 2
                tempArray.Add(Me(i))
            Next
            Return tempArray.GetEnumerator
        End Function

        Private Function IEnumerable_GetEnumerator() As System.Collections.IEnumerator Implements System.Collections.IEnumerable.GetEnumerator
            Return Me.GetEnumerator()
        End Function

        ''' <summary>
        ''' For flags (True, False, True), Contains(False) is True and IndexOf(True) is 0.
        ''' </summary>
        Public Function Contains(ByVal value As Boolean) As Boolean
            For i As Integer = 0 To 2
                If Me(i) = value Then Return True
            Next
            Return False
        End Function

        Public Function IndexOf(ByVal value As Boolean) As Integer
            For i As Integer = 0 To 2
                If Me(i) = value Then Return i
            Next
            Return -1
        End Function

        Public Sub Clear()
            ' The nested helper calls set x2, then x1, then x0 to False.
            x0 = InlineAssignHelper(x1, InlineAssignHelper(x2, False))
        End Sub

        ''' <summary>
        ''' Clear(True) turns every set flag off; Clear(False) leaves the flags unchanged.
        ''' </summary>
        Public Sub Clear(ByVal value As Boolean)
            For i As Integer = 0 To 2
                If Me(i) = value Then Me(i) = False
            Next
        End Sub

        ''' <summary>
        ''' Assigns through the ByRef target and returns the value, so assignments can be chained in
        ''' one expression.
        ''' </summary>
        Private Shared Function InlineAssignHelper(Of T)(ByRef target As T, ByVal value As T) As T
            target = value
            Return value
        End Function

#End Region

#Region "-Data Members-"

        Public x0 As Boolean
        Public x1 As Boolean
        Public x2 As Boolean

        ''' <summary>
        ''' Only indices 0 to 2 are valid; any other index throws IndexOutOfRangeException.
        ''' </summary>
        Default Public Property Item(ByVal index As Integer) As Boolean

            Get
                Select Case index
                    Case 0 : Return x0
                    Case 1 : Return x1
                    Case 2 : Return x2
                    Case Else : Throw New IndexOutOfRangeException()
                End Select
            End Get
            Set(ByVal value As Boolean)
                Select Case index
                    Case 0 : x0 = value
                    Case 1 : x1 = value
                    Case 2 : x2 = value
                    Case Else : Throw New IndexOutOfRangeException()
                End Select
            End Set
        End Property

#End Region

    End Structure


End Namespace
