' Writes queued log lines to per-device text files on a background thread, and zips files that
' have been replaced on a second background thread. Producers call PutToLogQueue. Every
' LogfileTimerInterval milliseconds, newWriteLogThread takes a snapshot of LogQueue, tracks each
' device's current file in LogFileCollection and appends each line through SaveLogdata. When a
' device's entries switch to a new file name, the previous file's properties go to
' PutToArchiveQueue if the entry asks for archiving. ArchivingThread takes one queued file per
' pass, hashes it with MD5 and zips it into the archive folder; on success it deletes the source,
' and it reports each stage through events.
Imports System
Imports System.IO
Imports System.Runtime
Imports System.Threading
Imports System.IO.Compression
Imports ICSharpCode
Imports System.Collections
Imports System.Security.Cryptography
Imports FGGeneral

''' <summary>
''' Events are raised synchronously on the thread that calls RaiseEvent, so handlers for the write
''' and archive events run on the two worker threads, and a slow handler delays the next write or
''' archive step.
''' </summary>
Public Class LogfileLogging

    Private mFileName As String = ""
    Private mFilePath As String = ""
    ''' <summary>
    ''' Pending LogFileQueueData entries from PutToLogQueue; newWriteLogThread empties it in one
    ''' step per pass, so it holds only the lines added since the writer's last pass.
    ''' </summary>
    Private LogQueue As New Queue
    ''' <summary>
    ''' FileLogProperties of files waiting to be zipped; PutToArchiveQueue fills it and
    ''' ArchivingThread drains it one item per pass.
    ''' </summary>
    Private ArchiveQueue As New Queue
    ''' <summary>
    ''' Output format read only by WriteLogThread; SaveLogdata ignores it and uses each entry's own
    ''' FileType instead.
    ''' </summary>
    Private mLogfileType As LogFileType
    Private ArchiveTimer As System.Threading.Timer
    Private mArchiveTimerInterval As Long
    Private ArchiveThread As Thread
    ''' <summary>
    ''' Besides starting the thread, this delegate object is the Monitor lock that ArchivingThread
    ''' holds for each pass and releases before its sleep.
    ''' </summary>
    Private ArchiveThreadStart As New ThreadStart(AddressOf ArchivingThread)
    Event PutLogToArchive(LogProp As FGGeneral.FileLogProperties)
    Event LogFileCreated(LogProp As FGGeneral.FileLogProperties)
    ''' <summary>
    ''' Raised by ArchivingThread before zipping, with status 1 and the MD5 of the file, or an empty
    ''' string when the file is missing or cannot be read.
    ''' </summary>
    Event UpdateLogfile(Device As String, Filename As String, MD5 As String, FilePath As String, ArchivePath As String, Status As Integer)
    ''' <summary>
    ''' Raised after zipping: Archived True with status 3 on success, or False with status 2 when
    ''' Zipit fails.
    ''' </summary>
    Event UpdateArchiveStatusOnLogfile(Device As String, Filename As String, Archived As Boolean, Status As Integer)
    Event StartArchive(Device As String, Filename As String, TimeStarted As DateTime)
    Event StopArchive(Device As String, Filename As String, TimeStopped As DateTime)

    'LogfileLogging-Timer objects 
    Private FileTimer As System.Threading.Timer
    Private logFileThread As Thread
    ''' <summary>
    ''' Also used as the Monitor lock that newWriteLogThread holds while a pass is working.
    ''' </summary>
    Private logFileThreadStart As New ThreadStart(AddressOf newWriteLogThread)

    'Error Logging 
    Event LogError(ByVal SubRoutine As String, ByVal ErrorMessage As String)
    Event LogArchive(ByVal Logfilename As String, ByVal Logfilepath As String)
    Public dontCheckNewFile As Boolean
    ''' <summary>
    ''' Writes to the Windows Application event log; used for failures in the queue paths and
    ''' properties, while most progress messages go through the LogError event.
    ''' </summary>
    Dim DebugLogFileEventLog As New EventLog

    Dim CurrentSize As Long

    Dim debuglogFileQueueDataThread As Boolean
    Dim debugArchiveQueueDataThread As Boolean

    Dim mLogString As String
    Dim mLogFileTimerInterval As Integer
    ''' <summary>
    ''' Maps a device name to the FileLogProperties of the file it is currently writing: file name,
    ''' paths, event count, size and last write time. newWriteLogThread adds entries and switches
    ''' their file names; SaveLogdata updates size and last write.
    ''' </summary>
    Private LogFileCollection As New Hashtable

    ''' <summary>
    ''' Writable performance counter that WriteLogThread sets to the queue length; it stays Nothing
    ''' if creating it failed.
    ''' </summary>
    Private _LogfileQueueCount As System.Diagnostics.PerformanceCounter


    ''' <summary>
    ''' Returns the number of pending log lines; if reading fails, the error goes to the event log
    ''' and the property returns 0, the default for Integer.
    ''' </summary>
    ReadOnly Property LogQueueCount() As Integer
        Get
            Try 'Kun 1 writer - multiple readers 
                SyncLock GetType(Queue)
                    Return LogQueue.Count
                End SyncLock
            Catch ex As Exception
                DebugLogFileEventLog.WriteEntry("LogQueueCount " & mLogString & " " & ex.Message, EventLogEntryType.Error)
            End Try
        End Get

    End Property
    ''' <summary>
    ''' Same pattern as LogQueueCount, for files waiting to be archived.
    ''' </summary>
    ReadOnly Property ArchiveQueueCount() As Integer
        Get
            Try 'Kun 1 writer - multiple readers 
                SyncLock GetType(Queue)
                    Return ArchiveQueue.Count
                End SyncLock
            Catch ex As Exception
                DebugLogFileEventLog.WriteEntry("ArchiveQueueCount " & mLogString & " " & ex.Message, EventLogEntryType.Error)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Milliseconds newWriteLogThread sleeps between passes; the field is read at each sleep, so a
    ''' new value applies from the next pass.
    ''' </summary>
    Property LogfileTimerInterval As Integer
        Set(value As Integer)
            mLogFileTimerInterval = value
        End Set
        Get
            Return mLogFileTimerInterval
        End Get

    End Property
    ReadOnly Property LogFileSize As Long
        Get

            Try
                Return CurrentSize
            Catch ex As Exception

            End Try
        End Get

    End Property


    ''' <summary>
    ''' Returns the entry newWriteLogThread keeps for a device, or Nothing for a device that has not
    ''' logged anything yet.
    ''' </summary>
    ReadOnly Property getLogFileProperties(ByVal Device As String) As FGGeneral.FileLogProperties
        Get
            If LogFileCollection.ContainsKey(Device) Then
                Dim rFileLogProp As New FGGeneral.FileLogProperties
                rFileLogProp = LogFileCollection.Item(Device)
                Return rFileLogProp
            Else
                Return Nothing
            End If
        End Get
    End Property


    ''' <summary>
    ''' Stores the settings and starts both worker threads at once, so logging and archiving run as
    ''' soon as the object exists. They are background threads and do not keep the process alive.
    ''' Events raised during construction, including those from initDebugLogFileEventlog, reach no
    ''' handler, because handlers can only be attached once New has returned a reference.
    ''' </summary>
    Sub New(ByVal logtype As LogFileType, Optional ByVal logstring As String = "", Optional LogFileTimerInterval As Integer = 5000)


        Try
            mLogfileType = logtype
            mLogString = logstring
            mLogFileTimerInterval = LogFileTimerInterval

            'Debug Event logger for log to file 
            initDebugLogFileEventlog()

            debuglogFileQueueDataThread = False
            debugArchiveQueueDataThread = False



            InitLogfileQueuePerformanceCounter()


            ' The writer thread runs newWriteLogThread, not WriteLogThread, and loops for the
            ' lifetime of the process.
            logFileThread = New Thread(logFileThreadStart)
            logFileThread.IsBackground = True
            logFileThread.Priority = ThreadPriority.Normal
            logFileThread.SetApartmentState(Threading.ApartmentState.MTA)
            logFileThread.Name = "WriteTimerlog - logFileThreadStart"
            logFileThread.Start()


            ' The archive thread idles in its loop until PutToArchiveQueue has queued a file.
            ArchiveThread = New Thread(ArchiveThreadStart)
            ArchiveThread.IsBackground = True
            ArchiveThread.Priority = ThreadPriority.Normal
            ArchiveThread.SetApartmentState(Threading.ApartmentState.MTA)
            ArchiveThread.Name = "WriteTimerlog - ArchiveThreadStart"
            ArchiveThread.Start()

        Catch ex As Exception
            DebugLogFileEventLog.WriteEntry("Logfile - new " & mLogString & " " & ex.Message, EventLogEntryType.Error)
        End Try
    End Sub

    ''' <summary>
    ''' Prepares a writable counter on the local machine; any failure is swallowed, which leaves the
    ''' counter unset or partly configured.
    ''' </summary>
    Sub InitLogfileQueuePerformanceCounter()
        Try
            _LogfileQueueCount = New System.Diagnostics.PerformanceCounter()
            _LogfileQueueCount.CategoryName = "Evtelin Network Agent Syslog Server"
            _LogfileQueueCount.CounterName = "Log file Queue Count"
            _LogfileQueueCount.MachineName = "."
            _LogfileQueueCount.ReadOnly = False
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Registers the event source in the Application log if it is missing and writes a start entry.
    ''' Creating a source usually needs administrative rights; a failure is reported only as a
    ''' LogError event.
    ''' </summary>
    Public Sub initDebugLogFileEventlog()
        Try
            If Not EventLog.SourceExists("Neo_LogFile") Then
                EventLog.CreateEventSource("Neo_LogFile", "Application")
            End If
            DebugLogFileEventLog.Source = "Neo_LogFile"
            DebugLogFileEventLog.Log = "Application"
            DebugLogFileEventLog.WriteEntry("InitDebugLogFileEventLog Started " & mLogString, EventLogEntryType.Information)
        Catch ex As Exception
            RaiseEvent LogError("initDebugLogFileEventLog ", ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Producer entry point. It adds one line under LogQueue.SyncRoot, the same lock
    ''' newWriteLogThread holds while it clones and clears the queue, so a line cannot slip in
    ''' between the clone and the clear and be lost. Nothing values are dropped without notice.
    ''' </summary>
    Public Sub PutToLogQueue(ByVal LogData As FGGeneral.LogFileQueueData)

        Try
            SyncLock LogQueue.SyncRoot
                If Not IsNothing(LogData) Then
                    LogQueue.Enqueue(LogData)
                End If

            End SyncLock
        Catch ex As Exception
            DebugLogFileEventLog.WriteEntry("PutToLogQueue " & mLogString & " " & ex.Message, EventLogEntryType.Error)

        End Try
    End Sub
    ''' <summary>
    ''' Queues a finished file for ArchivingThread and announces it through LogError.
    ''' newWriteLogThread calls it when a device switches files, and because it is public a caller
    ''' can also queue a file directly. Nothing is ignored.
    ''' </summary>
    Public Sub PutToArchiveQueue(ByVal FileProp As FGGeneral.FileLogProperties)

        Try
            SyncLock ArchiveQueue.SyncRoot
                If Not IsNothing(FileProp) Then
                    RaiseEvent LogError("PutToArchiveQueue", "Putting " & FileProp.Filename & " from " & FileProp.Device & " to ArchiveQueue")
                    ArchiveQueue.Enqueue(FileProp)
                End If

            End SyncLock
        Catch ex As Exception
            RaiseEvent LogError("PutToArchiveQueue", ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Returns a copy of the archive queue in queue order, so callers can inspect pending files
    ''' without changing the queue. The Finally block clears the local TmpList after Return has
    ''' already taken its value, so the caller still receives the list; on an exception the result
    ''' is Nothing.
    ''' </summary>
    Function getArchiveQueue() As List(Of FileLogProperties)
        Dim ArchiveQueueData As New Object
        Dim TmpList As New List(Of FileLogProperties)
        Try
            SyncLock ArchiveQueue.SyncRoot
                ArchiveQueueData = ArchiveQueue.ToArray()
                For Each SingleQueueData As FileLogProperties In ArchiveQueueData
                    TmpList.Add(SingleQueueData)
                Next
                Return TmpList

            End SyncLock
        Catch ex As Exception
            getArchiveQueue = Nothing
        Finally
            ArchiveQueueData = Nothing
            TmpList = Nothing
        End Try
    End Function


    ''' <summary>
    ''' Alternative writer that drains LogQueue while holding its lock and appends each entry in the
    ''' format chosen by mLogfileType. It first publishes the queue length to the performance
    ''' counter and, in its Finally block, rearms FileTimer if one is set. The constructor starts
    ''' newWriteLogThread instead.
    ''' </summary>
    Public Sub WriteLogThread()
        Dim i As Integer
        Dim Logdata As New LogFileQueueData
        Dim FirstRun As Boolean = True
        Dim logqueueCount As Integer
        Try
            SyncLock LogQueue.SyncRoot
                ' The count is read once, and the loop below dequeues at most that many entries;
                ' lines added after this point wait for the next call.
                logqueueCount = LogQueue.Count
                _LogfileQueueCount.RawValue = logqueueCount
            End SyncLock

            If logqueueCount > 0 Then
                Dim starttimer As String
                Dim endtimer As String
                If debuglogFileQueueDataThread Then
                    starttimer = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss.fff")
                End If
                Try
                    SyncLock LogQueue.SyncRoot
                        For i = 1 To logqueueCount
                            If LogQueue.Count > 0 Then
                                Logdata = LogQueue.Dequeue()
                            Else
                                Exit For
                            End If
                            If Not IsNothing(Logdata) Then
                                ' FileShare.ReadWrite lets other handles keep the file open for
                                ' reading or writing while this append runs.
                                Using sw = New IO.FileStream(Logdata.LogFilePath & "\" & Logdata.LogfileName, System.IO.FileMode.Append, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite)
                                    If debuglogFileQueueDataThread Then
                                    End If
                                    mFileName = Logdata.LogfileName
                                    FirstRun = False

                                    If Logdata.LogfileName = mFileName Then


                                        Using sww = New StreamWriter(sw)
                                            ' Log writes "date device data". TestLogfileType
                                            ' writes date, severity text, device and data
                                            ' separated by tabs. Monitoring writes only the data.
                                            ' Any other type writes nothing.
                                            If mLogfileType = LogFileType.Log Then
                                                sww.WriteLine(Logdata.LogDate & " " & Logdata.Device & " " & Logdata.EventData)
                                            ElseIf mLogfileType = LogFileType.TestLogfileType Then
                                                sww.WriteLine(Logdata.LogDate & vbTab & Logdata.LogSeverityText & vbTab & Logdata.Device & vbTab & Logdata.EventData)
                                            ElseIf mLogfileType = LogFileType.Monitoring Then
                                                sww.WriteLine(Logdata.EventData)
                                            End If

                                        End Using


                                    Else
                                        Using sww = New StreamWriter(Logdata.LogFilePath & "\" & Logdata.LogfileName, True)
                                            mFileName = Logdata.LogfileName
                                            FirstRun = False
                                            sww.WriteLine(Logdata.LogDate & " " & Logdata.EventData)
                                        End Using

                                    End If
                                End Using
                            End If
                        Next i
                        If debuglogFileQueueDataThread Then
                            endtimer = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss.fff")
                        End If
                    End SyncLock
                Catch ex As Exception
                    DebugLogFileEventLog.WriteEntry("WriteLogThread " & mLogString & " " & ex.Message, EventLogEntryType.Error)
                Finally

                End Try
            End If
            Logdata = Nothing

        Catch ex As Exception
            DebugLogFileEventLog.WriteEntry("WriteLogThread end " & mLogString & " " & ex.Message, EventLogEntryType.Error)
        Finally
            ' Runs whether or not writing failed, so a timer-driven caller fires again after
            ' mLogFileTimerInterval.
            Try
                If Not IsNothing(FileTimer) Then
                    FileTimer.Change(mLogFileTimerInterval, mLogFileTimerInterval)

                End If
            Catch ex As Exception
                DebugLogFileEventLog.WriteEntry("WriteLogThread end Finally " & mLogString & " " & ex.Message, EventLogEntryType.Error)
            End Try
        End Try
    End Sub


    ''' <summary>
    ''' Main writer loop started by the constructor. Each pass takes the Monitor on
    ''' logFileThreadStart, swaps the whole queue out under the SyncRoot lock and processes the
    ''' snapshot without that lock. It then releases the Monitor and sleeps LogfileTimerInterval
    ''' milliseconds. With the default of 5000, a line queued just after a pass waits about five
    ''' seconds before it reaches disk.
    ''' </summary>
    Public Sub newWriteLogThread()
        Try
            Dim Logdata As New LogFileQueueData
            Dim i As Integer = 0
            Dim starttimer As String = ""
            Dim endtimer As String = ""
            Dim newtime As String = ""
            Dim templogQueue As New Queue
            Dim templogQueueCount As Integer = 0
            While True

                System.Threading.Monitor.Enter(logFileThreadStart)
                Try
                SyncLock LogQueue.SyncRoot
                    i = LogQueue.Count
                    If i > 0 Then

                        ' Cloning and clearing under one lock hands every pending line to this
                        ' pass, and producers can enqueue again as soon as the lock is released;
                        ' the slow file writes below then run outside the lock.
                        templogQueue = LogQueue.Clone
                        i = templogQueue.Count
                        LogQueue.Clear()
                    End If
                    If debuglogFileQueueDataThread Then

                    End If
                End SyncLock
                If i > 0 Then
                    If debuglogFileQueueDataThread Then
                        starttimer = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss.fff")
                        RaiseEvent LogError("newWriteLogThread ", mLogString & " - Starttimer " & starttimer & " " & mLogString)

                    End If
                    ' i is the snapshot size, so the loop processes exactly the cloned entries;
                    ' the Count check only guards against a shorter snapshot.
                    For templogQueueCount = 1 To i
                        If templogQueue.Count > 0 Then
                            Logdata = templogQueue.Dequeue()
                        Else
                            Exit For
                        End If
                        'Check for new archive file, archive the file and create a new file - then save the logdata in the new file 
                        'Get the fileproperties from the logfilecollection
                        'Changed to Logfilecollection to find out if log file is already used 
                        If Not IsNothing(LogFileCollection) Then
                            If Not IsNothing(Logdata.Device) Then
                                If Logdata.Device.Length > 0 Then
                                    ' First entry for a device: record its file as the current one
                                    ' with an event count of 1. SaveLogdata fills in FileSize and
                                    ' LastWrite after the line is written.
                                    If Not LogFileCollection.Contains(Logdata.Device) Then
                                        Dim newFileProp As New FileLogProperties
                                        newFileProp.Device = Logdata.Device
                                        newFileProp.Filename = Logdata.LogfileName
                                        newFileProp.FilePath = Logdata.LogFilePath
                                        newFileProp.ArchivePath = Logdata.ArchiveFolder
                                        newFileProp.EventCount = 1
                                        LogFileCollection.Add(Logdata.Device, newFileProp)
                                        RaiseEvent LogError("PutToLogQueue - Add new logfile to Logfilecollection", "Device " & newFileProp.Device & " " & newFileProp.Filename)
                                    Else
                                        'File exist in Logfile collection
                                        'Check if it is the same logfile or if it is a new file
                                        If Not LogFileCollection.Contains(Logdata.Device) Then
                                        Else
                                            'Check if logfilename is the same or if it is changed
                                            If Logdata.LogfileName.Equals(LogFileCollection.Item(Logdata.Device).filename) Then
                                                LogFileCollection.Item(Logdata.Device).Eventcount += 1
                                            Else
                                                'LogFile is updated. Archive oldfile
                                                'Take oldfile put to archive queue, add values in oldfile to newfile
                                                'Fetch and copy fileproperties 
                                                'Change collection properties filename to new filename
                                                Dim oldFileProp As FileLogProperties = LogFileCollection.Item(Logdata.Device)
                                                Dim oldfilename As String = oldFileProp.Filename
                                                Dim oldFileSize As Long = oldFileProp.FileSize
                                                Dim oldFileLastWrite As DateTime = oldFileProp.LastWrite
                                                Dim oldeventcount As Long = oldFileProp.EventCount
                                                Dim oldFilePath As String = oldFileProp.FilePath
                                                Dim oldArchiveFilename As String = oldFileProp.ArchiveFilename
                                                Dim oldArchivePath As String = oldFileProp.ArchivePath
                                                Dim oldDevice As String = oldFileProp.Device
                                                Dim newFileProp As New FileLogProperties
                                                With newFileProp
                                                    .Filename = oldfilename
                                                    .FileSize = oldFileSize
                                                    .LastWrite = oldFileLastWrite
                                                    .EventCount = oldeventcount
                                                    .FilePath = oldFilePath
                                                    .ArchiveFilename = oldArchiveFilename
                                                    .ArchivePath = oldArchivePath
                                                    .Device = oldDevice
                                                End With
                                                'Update oldfileproperties to filename and event to 1
                                                LogFileCollection.Item(Logdata.Device).Filename = Logdata.LogfileName
                                                LogFileCollection.Item(Logdata.Device).Eventcount = 1
                                                'Raise event handler to create the new logfile
                                                RaiseEvent LogFileCreated(LogFileCollection.Item(Logdata.Device))

                                                'Put old logfile to archive queue
                                                If Logdata.PutToArchive Then
                                                    PutToArchiveQueue(newFileProp)
                                                    RaiseEvent LogError("PutToLogQueue " & Logdata.Device, "Logfile " & oldfilename & " Taken to archiving")
                                                Else
                                                    RaiseEvent LogError("PutToLogQueue " & Logdata.Device, "Logfile " & oldfilename & " Is not Taken to archiving")
                                                End If
                                                RaiseEvent LogError("PutToLogQueue " & Logdata.Device, "Logfile Changed from " & oldfilename & " to " & Logdata.LogfileName)

                                                RaiseEvent LogError("PutToLogQueue " & Logdata.Device, "Logfile Size " & oldFileSize)
                                                RaiseEvent LogError("PutToLogQueue " & Logdata.Device, "Logfile Event count " & oldeventcount)
                                                RaiseEvent LogError("PutToLogQueue " & Logdata.Device, "Logfile LastWrite " & oldFileLastWrite.ToString)
                                            End If
                                        End If
                                    End If
                                Else
                                    'Somethig wrong - not all vital info is present in the logdata 
                                    RaiseEvent LogError("PutToLogQueue", "Logdata.device.length > 0")
                                End If
                            Else
                                'Somethig wrong - not all vital info is present in the logdata 
                            End If

                        End If
                        ' Every dequeued entry is written, including entries whose Device is
                        ' missing or empty; for those, only the tracking above is skipped.
                        If Not SaveLogdata(Logdata) Then
                            Diagnostics.Debug.WriteLine("newWriteLogThread " & mLogString & " error writing data to disk ")
                            RaiseEvent LogError("newWriteLogThread", mLogString & " error writing data to disk ")
                        End If

                    Next
                    templogQueue = Nothing

                    If debuglogFileQueueDataThread Then
                        newtime = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss.fff")
                        RaiseEvent LogError("newWriteLogThread ", mLogString & " - Endtimer " & newtime & " " & mLogString)
                    End If
                End If

                If debuglogFileQueueDataThread Then
                    newtime = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss.fff")
                End If

                Catch ex As Exception
                    Try
                        RaiseEvent LogError("newWriteLogThread", mLogString & " " & ex.Message)
                    Catch
                    End Try
                End Try
                ' Released before the sleep, so the lock on logFileThreadStart is held only while
                ' a pass is working.
                System.Threading.Monitor.Exit(logFileThreadStart)
                Thread.Sleep(mLogFileTimerInterval)
                endtimer = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss.fff")
                If debuglogFileQueueDataThread Then
                End If
            End While
        Catch ex As Exception
            ' Reached only if the loop throws outside its inner Try, which ends the thread. The
            ' Finally below releases the Monitor if this thread still holds it, so the lock is not
            ' left taken.
            If Not IsNothing(FileTimer) Then
                FileTimer.Change(5000, 5000)
            End If
        Finally
            If Not IsNothing(FileTimer) Then
                FileTimer.Change(5000, 5000)
            End If
            If System.Threading.Monitor.IsEntered(logFileThreadStart) Then System.Threading.Monitor.Exit(logFileThreadStart)
        End Try

    End Sub

    ''' <summary>
    ''' Archive worker started by the constructor. Each pass takes at most one file from
    ''' ArchiveQueue, hashes it and zips it to ArchivePath\Filename.zip; on success it waits for the
    ''' source to be free and deletes it. A pass that archives a file sleeps 5 seconds after the
    ''' file and 5 more after releasing the Monitor, so a backlog of three files takes at least
    ''' about 30 seconds.
    ''' </summary>
    Sub ArchivingThread()
        Dim ArchiveQueueData As New Queue
        Dim ArchiveLogfile As New FileLogProperties
        Try
            Dim queueCount As Integer = 0
            Dim i As Integer = 0

            Dim starttimer As String = ""
            Dim endtimer As String = ""
            Dim newtime As String = ""
            Dim j As Integer = 0

            While True

                ' Held for the whole pass and released before the final sleep, like the writer's
                ' Monitor on logFileThreadStart.
                System.Threading.Monitor.Enter(ArchiveThreadStart)

                'Checking for new archivefiles
                SyncLock ArchiveQueue.SyncRoot
                    queueCount = ArchiveQueue.Count

                    If queueCount > 0 Then

                        ' Only one item is moved per pass, so i is 1 here and further files wait
                        ' for later passes.
                        ArchiveQueueData = New Queue
                        ArchiveQueueData.Enqueue(ArchiveQueue.Dequeue())

                        i = ArchiveQueueData.Count

                    End If
                End SyncLock
                If debugArchiveQueueDataThread Then
                End If
                If i > 0 Then
                    For j = 1 To i
                        If ArchiveQueueData.Count > 0 Then
                            ArchiveLogfile = ArchiveQueueData.Dequeue()
                            If debugArchiveQueueDataThread Then
                                starttimer = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss.fff")
                                RaiseEvent LogError("ArchivingThread ", mLogString & " - Starttimer " & starttimer & " " & mLogString)
                            End If

                            RaiseEvent StartArchive(ArchiveLogfile.Device, ArchiveLogfile.Filename, DateTime.Now())


                            ' The MD5 is taken from the uncompressed source before zipping; it
                            ' stays empty when the file is missing or ComputeMD5 fails.
                            Dim MD5 As String = ""
                            Dim hashWatch As New Stopwatch
                            hashWatch.Start()
                            ' A missing source skips hashing; Zipit then fails as well, and the
                            ' file is reported with status 2.
                            If IO.File.Exists(ArchiveLogfile.FilePath & "\" & ArchiveLogfile.Filename) Then
                                MD5 = ComputeMD5(ArchiveLogfile.FilePath & "\" & ArchiveLogfile.Filename)
                            End If
                            hashWatch.Stop()
                            If debugArchiveQueueDataThread Then
                                RaiseEvent LogError("ArchivingThread ", "ArchivingThread - " & mLogString & " - File MD5 took " & hashWatch.ElapsedMilliseconds & " ms")
                            End If


                            RaiseEvent UpdateLogfile(ArchiveLogfile.Device, ArchiveLogfile.Filename, MD5, ArchiveLogfile.FilePath, ArchiveLogfile.ArchivePath, 1)
                            ' The source is FilePath\Filename; the zip is ArchivePath\Filename
                            ' with ".zip" appended and holds one entry named Filename.
                            If Zipit(ArchiveLogfile.FilePath & "\" & ArchiveLogfile.Filename, ArchiveLogfile.Filename, ArchiveLogfile.ArchivePath & "\" & ArchiveLogfile.Filename) Then
                                RaiseEvent LogError("ArchivingThread", "Archived " & ArchiveLogfile.Filename & " to " & ArchiveLogfile.ArchivePath)
                                RaiseEvent UpdateArchiveStatusOnLogfile(ArchiveLogfile.Device, ArchiveLogfile.Filename, True, 3)
                                RaiseEvent StopArchive(ArchiveLogfile.Device, ArchiveLogfile.Filename, DateTime.Now())
                                ' The source is deleted only after a successful zip.
                                ' StartFileCheck waits up to about 45 seconds for other handles to
                                ' close, and the delete is attempted either way; a failed delete
                                ' is logged and the file is left in place.
                                If IO.File.Exists(ArchiveLogfile.FilePath & "\" & ArchiveLogfile.Filename) Then
                                    Try
                                        Dim stopWatch1 As New Stopwatch
                                        stopWatch1.Start()
                                        StartFileCheck(ArchiveLogfile.FilePath & "\" & ArchiveLogfile.Filename)
                                        stopWatch1.Stop()

                                        IO.File.Delete(ArchiveLogfile.FilePath & "\" & ArchiveLogfile.Filename)

                                    Catch ex As Exception
                                        'Don't delete the file
                                        RaiseEvent LogError("ArchivingThread - Delete logfile : " & ArchiveLogfile.Device & " - " & ArchiveLogfile.FilePath & "\" & ArchiveLogfile.Filename, ex.Message)
                                    End Try
                                End If
                            Else
                                RaiseEvent LogError("ArchivingThread", "Failed to Zip the file")
                                RaiseEvent UpdateArchiveStatusOnLogfile(ArchiveLogfile.Device, ArchiveLogfile.Filename, False, 2)
                                RaiseEvent StopArchive(ArchiveLogfile.Device, ArchiveLogfile.Filename, DateTime.Now())
                            End If

                            If debugArchiveQueueDataThread Then

                                endtimer = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss.fff")
                                RaiseEvent LogError("ArchivingThread ", mLogString & " - Endtimer " & endtimer & " " & mLogString)
                            End If
                            ' Pause after each archived file, on top of the sleep at the end of
                            ' the pass.
                            Thread.Sleep(5000)
                        End If

                    Next
                    ArchiveQueueData = Nothing
                End If

                ' Reset so that the next pass does nothing unless it dequeues a file.
                i = 0
                System.Threading.Monitor.Exit(ArchiveThreadStart)
                Thread.Sleep(5000)
                newtime = DateTime.Now.ToString("dd-MM-yyyy HH:mm:ss.fff")
                If debugArchiveQueueDataThread Then

                End If
            End While

        Catch ex As Exception
            ' Reached only if the loop itself throws, which ends the archive thread; the Finally
            ' releases the Monitor if it is still held and clears the locals.
            RaiseEvent LogError("Error in ArchivingThread", mLogString & " - End " & ex.Message)
            If Not IsNothing(ArchiveTimer) Then
                ArchiveTimer.Change(5000, 5000)
            End If
        Finally
            If Not IsNothing(ArchiveTimer) Then
                ArchiveTimer.Change(5000, 5000)
            End If
            If System.Threading.Monitor.IsEntered(ArchiveThreadStart) Then System.Threading.Monitor.Exit(ArchiveThreadStart)
            ArchiveQueueData = Nothing
            ArchiveLogfile = Nothing
        End Try


    End Sub


    ''' <summary>
    ''' Tries up to 10 times, 5 seconds apart, to open the file with FileShare.None, which succeeds
    ''' only when no other handle is open. It returns on the first success or after the tenth
    ''' failure, about 45 seconds later, and tells the caller nothing either way. Exit While inside
    ''' the Using still disposes the stream, so the check leaves no handle open.
    ''' </summary>
    Sub StartFileCheck(ByVal Filename As String)
        Dim i As Integer = 0

        While True
            Try
                i = i + 1

                Using fs As New IO.FileStream(Filename, System.IO.FileMode.Open, System.IO.FileAccess.Read, IO.FileShare.None)
                    RaiseEvent LogError("StartFileCheck", "!!!!!!!!!!!!!!!!!!!!! " & Filename & " Will be put to process queue. File has been checked " & i & " Time's")
                    Exit While
                End Using
            Catch ex As Exception
            End Try
            ' Reached only after a failed open, because a successful open leaves the loop first.
            RaiseEvent LogError("StartFileCheck", "Trying to check file again, checked : " & i & " Time/s")
            If i = 10 Then
                Exit While
            End If
            Thread.Sleep(5000)
            Dim DoContunue As Boolean = True
        End While
    End Sub
    ''' <summary>
    ''' Appends one line to LogFilePath\LogfileName and updates the device's FileSize and
    ''' LastWrite if the device is tracked. FileType Log and SYSLOG write "date device data" and
    ''' Monitoring writes the data only. Any other type writes no line but still returns True.
    ''' Returns False on any exception, for example a missing folder.
    ''' </summary>
    Function SaveLogdata(ByVal Logdata As FGGeneral.LogFileQueueData) As Boolean
        Try
            If IsNothing(Logdata) Then Return False
            Try
                ' Each call opens, appends and closes the file, so no handle stays open between
                ' lines and other programs can read the file between writes.
                Using fs2 As New IO.FileStream(Logdata.LogFilePath & "\" & Logdata.LogfileName, System.IO.FileMode.Append, System.IO.FileAccess.Write, IO.FileShare.ReadWrite)

                    Using sw = New StreamWriter(fs2)

                        If IsNothing(Logdata.FileType) Then
                            sw.WriteLine(Logdata.LogDate & " " & Logdata.Device & " " & Logdata.EventData)
                        Else
                            If Logdata.FileType = LogFileType.Log Or Logdata.FileType = LogFileType.SYSLOG Then
                                sw.WriteLine(Logdata.LogDate & " " & Logdata.Device & " " & Logdata.EventData)
                            ElseIf Logdata.FileType = LogFileType.Monitoring Then
                                sw.WriteLine(Logdata.EventData)
                            End If
                        End If

                        ' Size and last write are tracked only for devices already in
                        ' LogFileCollection; newWriteLogThread adds the device before calling
                        ' this, so even a device's first line is recorded.
                        If Not IsNothing(Logdata.Device) Then
                            If Logdata.Device.Length > 0 Then
                                If LogFileCollection.Contains(Logdata.Device) Then
                                    ' Flush pushes the StreamWriter's buffered line into the
                                    ' FileStream so that Length includes it; without it the
                                    ' recorded size would miss this line.
                                    sw.Flush()
                                    LogFileCollection.Item(Logdata.Device).filesize = fs2.Length
                                    LogFileCollection.Item(Logdata.Device).lastwrite = DateTime.Now
                                End If
                            End If
                        End If

                    End Using
                End Using

                Return True
            Catch ex As Exception
                Return False
            Finally
            End Try
        Catch ex As Exception
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Compresses one file into a new zip at ZipPath plus ".zip" with compression level 5,
    ''' replacing any existing archive of that name. Returns False when the source is missing or any
    ''' step throws; an exception is written to the console, not raised as LogError.
    ''' </summary>
    Function Zipit(ByVal FilePath As String, ByVal ZipFilename As String, ByVal ZipPath As String) As Boolean
        'Create a FileStream object for reading 
        'the source file into a byte array.
        Dim buffer As System.Byte()
        Dim Buffersize As Integer = 8096
        Try
            If IO.File.Exists(FilePath) Then
                Dim Sourcefilename As String = FilePath
                Console.WriteLine(Sourcefilename)
                ' An existing archive of the same name is deleted so that File.Create starts a
                ' fresh zip; if the delete throws, the Catch returns False and nothing is written.
                If IO.File.Exists(ZipPath & ".zip") Then
                    'Delete the Archive file
                    Console.WriteLine("ZIP File already exist " & ZipPath & ".zip")
                    RaiseEvent LogError("ZipIt", "Archive Error - Zip fil eksisterer allerede " & ZipPath & ".zip - sletter arkivet")
                    IO.File.Delete(ZipPath & ".zip")
                End If

                If Not IO.File.Exists(ZipPath & ".zip") Then
                    RaiseEvent LogError("ZipIt", "Putting " & FilePath & " To Zip Archive : " & ZipPath & ".zip")
                    ' ZipOutputStream owns the stream from File.Create and closes it along with
                    ' itself.
                    Using ZipStream As ICSharpCode.SharpZipLib.Zip.ZipOutputStream = New ICSharpCode.SharpZipLib.Zip.ZipOutputStream(File.Create(ZipPath & ".zip"))
                    ZipStream.SetLevel(5)
                    Using ZipFile As System.IO.FileStream = File.OpenRead(Sourcefilename)
                        ' Larger files use an 8096-byte buffer. For smaller files, ReDim with the
                        ' length as upper bound gives length plus one elements, for example 100
                        ' bytes for a 99-byte file.
                        If ZipFile.Length > Buffersize Then
                            ReDim buffer(Buffersize - 1)
                        Else
                            ReDim buffer(ZipFile.Length)
                        End If

                        Dim byteCount As Integer

                        ' The entry is named by the bare file name, so the archive holds no folder
                        ' path.
                        Dim File As ICSharpCode.SharpZipLib.Zip.ZipEntry = New ICSharpCode.SharpZipLib.Zip.ZipEntry(ZipFilename)
                        ZipStream.PutNextEntry(File)
                        'This will be the most time consuming part of the process
                        Dim bytesRead As Long = ZipFile.Length
                        Dim StepBatchSize As Long
                        'Calculate average bytes read
                        If bytesRead < Buffersize Then
                            StepBatchSize = 1
                        Else
                            StepBatchSize = bytesRead / Buffersize
                            StepBatchSize = StepBatchSize / 10
                        End If
                        Dim K As Long = 0
                        Dim progress2 As Integer = 0
                        Do
                            ' Read returns 0 at end of file, which ends the loop after a final
                            ' zero-length Write.
                            byteCount = ZipFile.Read(buffer, 0,
                                                 buffer.Length)
                            ZipStream.Write(buffer, 0, byteCount)
                            K = K + 1

                        Loop While byteCount > 0

                        Console.WriteLine("Adding file : to zip " & Sourcefilename)
                        ' Finish writes the zip's central directory, without which the archive
                        ' cannot be read as a zip.
                        ZipStream.Finish()
                        ZipStream.Close()
                    End Using
                    End Using
                End If
            Else
                RaiseEvent LogError("ZipIt", "Archive Error - Source fil eksisterer ikke " & FilePath & " Zip arkivering afsluttet")
                Return False
            End If


            Return True
        Catch ex As Exception
            Console.WriteLine("Error in Zipit " & ex.Message)
            Return False
        Finally
            buffer = Nothing
        End Try

    End Function

    ''' <summary>
    ''' Hashes the file as a stream, so it is not loaded into memory, and returns 32 lowercase hex
    ''' characters. FileMode.Open with no access given opens for reading and writing, so a read-only
    ''' file or one held by another writer gives an empty string.
    ''' </summary>
    Function ComputeMD5(ByVal Filename As String) As String
        Try
            Dim MD5Hash As String = ""
            Using FileStream As New FileStream(Filename, FileMode.Open)
                Dim MD5 As New MD5CryptoServiceProvider
                MD5.ComputeHash(FileStream)
                Dim Ascii As New System.Text.ASCIIEncoding()
                MD5Hash = BitConverter.ToString(MD5.Hash).Replace("-", "").ToLower
            End Using
            Return MD5Hash
        Catch ex As Exception
            Console.WriteLine("Error in ComputeMD5 " & ex.Message)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the same format as ComputeMD5 but reads the whole file into memory first, so memory
    ''' use grows with file size.
    ''' </summary>
    Function ComputeMD5New(ByVal Filename As String) As String
        Try
            Dim MD5 As New MD5CryptoServiceProvider
            MD5.ComputeHash(IO.File.ReadAllBytes(Filename))
            Dim MD5Hash As String = ""
            MD5Hash = BitConverter.ToString(MD5.Hash).Replace("-", "").ToLower
            Return MD5Hash
        Catch ex As Exception
            Console.WriteLine("Error in ComputeMD5 " & ex.Message)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Returns the SHA-256 as Base64, 44 characters for the 32-byte hash, not hex like the MD5
    ''' functions. It opens the file read-only with read sharing and an 8192-byte buffer, and
    ''' returns an empty string on any error.
    ''' </summary>
    Function ComputeSHA256(ByVal Filename As String) As String
        Try
            Dim FS As New FileStream(Filename, FileMode.Open, FileAccess.Read, FileShare.Read, 8192)
            Dim SHA As System.Security.Cryptography.SHA256 = New System.Security.Cryptography.SHA256Managed
            SHA.ComputeHash(FS)
            FS.Close()
            Dim Ascii As New System.Text.ASCIIEncoding()
            Dim SHA256Hash As String = ""
            SHA256Hash = Convert.ToBase64String(SHA.Hash)
            Return SHA256Hash
        Catch ex As Exception
            Console.WriteLine("Error in ComputeMD5 " & ex.Message)
            Return ""
        End Try
    End Function

End Class
