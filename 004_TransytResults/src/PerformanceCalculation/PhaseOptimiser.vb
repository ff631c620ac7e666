' Runs an external phase optimiser for each chosen signal controller and writes the best timings
' it finds back into the data model. For each controller, WriteInputFilegOSCDPro turns the stages,
' sequences and controlling links, traffic streams and pedestrian crossings into fixed-width text
' records. That text is saved under a fixed name in the temp folder, and RunOSCADYPROLauncher
' starts the launcher process and reads its return code. ChangeSignalSettings then reads the XML
' result and rebuilds the controller's stage sequence and phase green periods. The shared data
' file and the two phase dictionaries are filled while the input is written and read again when
' the results are applied, so these steps must run in that order for the same controller.
Imports System.IO
Imports System.Text
Imports TRANSYTDataModel.TRANSYTData
Imports TRANSYT.DataFileNS
Imports TransytSignals.Model
Imports Core
Imports Utilities
Imports App.Serialization
Imports App.Common
Imports App.SignalDefaults
Imports App.SignalStages
Imports SignalModel

Namespace PerformanceCalculation

    Friend Class PhaseOptimiser

        ''' <summary>
        ''' Set by RunOSCADYProPhaseOptimiser before anything else runs for a controller. It is then
        ''' read by WriteInputFilegOSCDPro and ChangeSignalSettings, neither of which takes the data
        ''' file as a parameter.
        ''' </summary>
        Private Shared currentDataFile As DataFileTransyt

        Private Declare Function SIGSIGN_ANALYSIS Lib "OscadyPro.dll" () As Short
        ''' <summary>
        ''' Win32 imports that load a DLL by file name, look up one of its exported functions by
        ''' name, and release the DLL.
        ''' </summary>
        Private Declare Function LoadLibraryA Lib "kernel32.dll" (ByVal lpLibFileName As String) As IntPtr
        Private Declare Function GetProcAddress Lib "kernel32.dll" (ByVal hModule As IntPtr, ByVal procName As String) As IntPtr
        Private Declare Function FreeLibrary Lib "kernel32.dll" (ByVal hModule As IntPtr) As Boolean

        ''' <summary>
        ''' Both dictionaries hold the same PhaseMapping objects, keyed two ways. They are replaced
        ''' each time an input file is written, and ChangeSignalSettings looks up result phase
        ''' numbers in phasesByIndex, so they must still describe the controller whose results are
        ''' being read.
        ''' </summary>
        Private Shared phasesByTransytId As New Dictionary(Of String, PhaseMapping)
        Private Shared phasesByIndex As New Dictionary(Of Integer, PhaseMapping)

        ''' <summary>
        ''' Has the same shape as SIGSIGN_ANALYSIS: no arguments and a Short result.
        ''' </summary>
        Private Delegate Function AnalysisDelegate() As Short

#Region "Public Methods"

        ''' <summary>
        ''' Handles the controllers one at a time, in list order. The first exception from any
        ''' controller ends the loop, so the remaining controllers are not processed, and the
        ''' message is shown in a box. The refresh below runs whether or not an error occurred.
        ''' </summary>
        Public Shared Sub RunOptimiser(ByVal dataFile As DataFileTransyt, ByVal listOfControllers As List(Of String), ByVal isFullCyclePhaseOptimisation As Boolean)

            Try

                For Each controllerId In listOfControllers

                    Dim signalController As TRANSYTDataModel.TRANSYTData.ControllerStream = dataFile.TransytData.Network.GetControllerStream(controllerId)
                    If signalController Is Nothing Then
                        ' An ID with no matching controller stream stops the whole run here,
                        ' before any file is written for it.
                        Throw New Exception(Localisation.Translator.Translate("Can't find signal controller with this ID"))
                    End If

                    AppState.StatusManager.ShowStatus(String.Format(Localisation.Translator.Translate("Running Phase Optimiser for controller {0}..."), signalController.UniqueID.Value), True)

                    RunOSCADYProPhaseOptimiser(dataFile, signalController, isFullCyclePhaseOptimisation)

                    AppState.StatusManager.ResetStatus()

                Next

            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation)
            End Try

            dataFile.RaiseRefresh(True, Nothing)

        End Sub

        ''' <summary>
        ''' Runs one controller through the whole cycle: build the input text, write the input file,
        ''' run the launcher, then apply the results. Results are applied only when the launcher
        ''' returns True; every failure inside it is thrown as an exception instead.
        ''' </summary>
        Private Shared Sub RunOSCADYProPhaseOptimiser(ByVal dataFile As DataFileTransyt, ByVal signalController As ControllerStream, ByVal isFullCyclePhaseOptimisation As Boolean)

            ' This must be set before WriteInputFilegOSCDPro is called, because that function
            ' reads the data file from this field.
            currentDataFile = dataFile
            Dim text As String = ""

            text = WriteInputFilegOSCDPro(signalController, isFullCyclePhaseOptimisation, dataFile.TimeSegmentManager.CurrentTimeSegment)

            ' An empty input text ends the run quietly, without touching the registry or any
            ' files.
            If text = "" Then Exit Sub

            Dim tempDirToWriteIsgXmlInto = My.Computer.FileSystem.SpecialDirectories.Temp
            ' A trailing backslash is added so the file names below can be joined on directly.
            ' Because the names are fixed, each run overwrites the previous input file.
            If tempDirToWriteIsgXmlInto.EndsWith("\") = False Then tempDirToWriteIsgXmlInto = tempDirToWriteIsgXmlInto & "\"
            Dim isgFile As String = tempDirToWriteIsgXmlInto & "RESERVE#.ISG"
            Dim xmlFile As String = tempDirToWriteIsgXmlInto & "RESERVE#.XML"

            Try
                ' Stores the temp folder path as a per-user setting under the key named here, so
                ' the folder holding the input and result files can be found from that setting.
                My.Computer.Registry.SetValue("HKEY_CURRENT_USER\Software\VB and VBA Program Settings\OSCADY PRO\Settings", "TempFilePath", tempDirToWriteIsgXmlInto)
            Catch ex As ArgumentException
                ' ArgumentNullException derives from ArgumentException, so it is caught by this
                ' block too, and this test lets it pass silently. Any other argument error is
                ' rethrown with a message about the key path.
                If TypeOf ex Is ArgumentNullException = False Then
                    Throw New Exception(Localisation.Translator.Translate("The temporary registry key path is invalid or does not exist. OSCADY Pro may not be installed or its installation is corrupt"))
                End If
            Catch ex2 As Security.SecurityException
                Throw New Exception(ex2.Message & vbCrLf & String.Format(Localisation.Translator.Translate("Your current security settings are: {0}"), ex2.GrantedSet))
            Catch ex3 As UnauthorizedAccessException
                Throw New Exception(Localisation.Translator.Translate("The temporary registry key path is read-only and cannot be accessed. This should never happen."))
            End Try

            ' Passing False overwrites any existing input file rather than appending to it.
            Dim sw As New StreamWriter(isgFile, False)
            sw.WriteLine(text)
            sw.Close()
            sw.Dispose()
            ' Any earlier result file is removed, so ChangeSignalSettings cannot read results left
            ' over from a previous run.
            If File.Exists(xmlFile) Then File.Delete(xmlFile)

            ' The text from GetAncestorDisplayPath is used only to name the controller in error messages.
            If RunOSCADYPROLauncher(DataModelUtilities.UtilDataModelDisplay.GetAncestorDisplayPath(dataFile, signalController, True, True)) = True Then

                ' Read the XML file and change the signals of the controller
                ChangeSignalSettings(signalController, xmlFile)

            End If

        End Sub

        ''' <summary>
        ''' Starts the launcher, keeps the last line it writes to standard output, and treats that
        ''' line as a return code. Code 1 means success. The launcher is stopped after about 20
        ''' seconds. The function either returns True or throws, and a timeout is not thrown when
        ''' returnNoResults is True. In that case the last line read is still checked as a return
        ''' code.
        ''' </summary>
        Private Shared Function RunOSCADYPROLauncher(ByVal inputFileGUIText As String, Optional ByVal returnNoResults As Boolean = False) As Boolean

            Dim startInfo As New ProcessStartInfo("OSCADYProLauncher.exe")
            startInfo.Arguments = "adjkhasjkdhjkas"     ' Dummy argument...
            ' Redirecting the standard streams requires UseShellExecute to be False.
            startInfo.UseShellExecute = False
            startInfo.RedirectStandardOutput = True
            startInfo.RedirectStandardError = True
            startInfo.CreateNoWindow = True

            Dim procOscadyPROLauncher As New Process
            procOscadyPROLauncher.StartInfo = startInfo
            procOscadyPROLauncher.Start()
            ' Standard error is read asynchronously, so the child process is not held up by a full
            ' error pipe while this code reads standard output.
            procOscadyPROLauncher.BeginErrorReadLine()

            Dim reader As StreamReader = procOscadyPROLauncher.StandardOutput
            ' Despite its name, this flag starts as True and is set to False when the 20-second
            ' limit is reached. A value of False therefore means the launcher timed out.
            Dim hasLauncherTimedOut As Boolean = True
            Dim firstTime As Date = Date.Now
            ' This one-shot timer fires once, after 20000 ms, because its period is Infinite.
            ' Killing the process closes its output stream, which ends a ReadLine loop that is
            ' waiting on a launcher that has gone silent.
            Dim launcherTimer As New Threading.Timer(Sub(state)
                                                         hasLauncherTimedOut = False
                                                         Try
                                                             procOscadyPROLauncher.Kill()
                                                         Catch
                                                         End Try
                                                     End Sub, Nothing, 20000, Threading.Timeout.Infinite)
            ' If the launcher writes nothing, this default of "1" survives the loop and the run
            ' counts as successful.
            Dim line As String = "1"        ' Default Return Code is 1 (No Error)

            While (reader.EndOfStream = False)
                line = reader.ReadLine
                Threading.Thread.Yield()
                Dim timeout As TimeSpan = Date.Now.Subtract(firstTime)
                ' This check only runs after a line has been read. It covers a launcher that keeps
                ' writing output, while the timer covers one that writes nothing.
                If timeout.TotalSeconds > 20 Then
                    hasLauncherTimedOut = False
                    Exit While
                End If
            End While

            ' The timer is disposed so it cannot fire later against a process that has already
            ' been disposed.
            launcherTimer.Dispose()
            If hasLauncherTimedOut = False Then
                Try
                    procOscadyPROLauncher.Kill()
                Catch
                End Try
            End If
            procOscadyPROLauncher.Dispose()

            ' A timeout that is not thrown here falls through, and the last line read is then
            ' parsed as the return code.
            If hasLauncherTimedOut = False And returnNoResults = False Then
                Throw New Exception(String.Format(Localisation.Translator.Translate("Phase Optimiser has experienced a problem and has aborted. The timings on {0} have not been modified."), inputFileGUIText))
            End If

            Dim errCode As Integer = 1

            Try
                ' A line that does not parse sets errCode to 0, which is reported as an unknown
                ' error.
                errCode = Integer.Parse(line)
            Catch
                errCode = 0
            End Try

            ' For example, a final line of "3" fails this test and raises "Invalid character in
            ' data." A line of "1" passes, and the function returns True.
            If Not errCode = 1 Then
                Throw New Exception(String.Format(Localisation.Translator.Translate("An error occurred during Phase Optimisation: {0}{1}"), vbCrLf & vbCrLf, GetErrorCodeText(errCode)))
            End If

            Return True

        End Function

        ''' <summary>
        ''' Turns the launcher's numeric return code into a translated message. Codes outside 1 to
        ''' 10 give "Unknown Error".
        ''' </summary>
        Private Shared Function GetErrorCodeText(ByVal errorCode As Integer) As String
            Select Case errorCode
                Case 1 : Return Localisation.Translator.Translate("No Error")
                Case 2 : Return Localisation.Translator.Translate("Pivot point in simplex is zero.  This may be caused by invalid data such as phases that are unused or that cannot be analysed.  Please check that you have correctly set up phases, stages and the intergreen matrix.")
                Case 3 : Return Localisation.Translator.Translate("Invalid character in data.")
                Case 4 : Return Localisation.Translator.Translate("The only possible cycle time is zero or infinite. This may be due to conflicts between constraints and stages or other incompatible data, or because it is not possible to allocate all phases their minimum greens.")
                Case 5 : Return Localisation.Translator.Translate("One or more flows are zero.")
                Case 6 : Return Localisation.Translator.Translate("Fixed cycle time is zero.")
                Case 7 : Return Localisation.Translator.Translate("Effective green on one or more streams is zero or negative.")
                Case 8 : Return Localisation.Translator.Translate("Input file not found.")
                Case 9 : Return Localisation.Translator.Translate("All stages in the sequence have been forced, but one or more phases aren't included in any of the stages.  One or more phases would receive zero green time.")
                Case 10 : Return Localisation.Translator.Translate("One or more phases do not appear to control any traffic streams.  There may be incompatibilities in the data file between phases (including arrow phases) and traffic streams.")
                Case Else : Return Localisation.Translator.Translate("Unknown Error")
            End Select
        End Function

        ''' <summary>
        ''' Turns a warning code read from the result XML into a translated message. The placeholder
        ''' words such as "Arm x" or "phase p" are part of the fixed text and are never filled in.
        ''' </summary>
        Private Shared Function GetAnalysisErrorCodeText(ByVal analysisErrorCode As Integer) As String
            Select Case analysisErrorCode
                Case 1 : Return Localisation.Translator.Translate("Unable to find a cycle time for which the junction is within capacity. This implies either: 1. The junction is heavily overloaded, or 2. Some of the constraints are incompatible.")
                Case 2 : Return Localisation.Translator.Translate("The program was unable to find settings to maximise capacity, this implies that some of the constraints are incompatible.  Unable to minimise delay.")
                Case 3 : Return Localisation.Translator.Translate("(not used)")
                Case 4 : Return Localisation.Translator.Translate("The problem size is too big, please reduce the complexity.")
                Case 5 : Return Localisation.Translator.Translate("Arm x, Traffic Stream y is opposed but never appears in the same stage as its opposing Arm x, Traffic Stream y. The trafficstream will be assumed completely un-opposed.")
                Case 6 : Return Localisation.Translator.Translate("The option to optimise for critical cycle time only has been selected.")
                Case 7 : Return Localisation.Translator.Translate("(not used)")
                Case 8 : Return Localisation.Translator.Translate("The arrival rate for Arm x, Traffic Stream y is equal to or greater than its saturation flow; no calculations can be carried out.")
                Case 9 : Return Localisation.Translator.Translate("Stage x appears twice in the sequence, each single green phase in this stage should appear in all intervening stages.")
                Case 10 : Return Localisation.Translator.Translate("Phase p controlling opposed Arm x, Traffic Stream y also contains an unopposed Arm x, Traffic Stream y.")
                Case 11 : Return Localisation.Translator.Translate("Double green phase p has only one green period in this sequence.")
                Case 12 : Return Localisation.Translator.Translate("Arm x, Traffic Stream y is being modelled with one or more short lanes with total space for up to N vehicles.")
                Case 13 : Return Localisation.Translator.Translate("Stage s is non-maximal since it is possible for phase p to be included in it. If this stage is required to appear, the settings may not be optimal.")
                Case 14 : Return Localisation.Translator.Translate("There is a phase constraint between and double green phase p and a single green phase p, this may give incorrect settings or no solution.")
                Case 15 : Return Localisation.Translator.Translate("There is a constraint forcing a start or end lag between incompatible phases p and p. This constraint will be ignored.")
                Case 16 : Return Localisation.Translator.Translate("Arm x, Traffic Stream y has a maximum queue length of n vehicles, to give the trafficstream sufficient capacity to avoid a queue exceeding this requires a minimum effective green greater than the maximum cycle time. This constraint will be ignored.")
                Case 17 : Return Localisation.Translator.Translate("Stage s has a minimum duration of n seconds but is not in initial sequence ss, this minimum duration will be ignored.")
                Case 18 : Return Localisation.Translator.Translate("The delay optimisation failed to converge.")
                Case 19 : Return Localisation.Translator.Translate("Phase p controlling Arm x, Traffic Stream y also controls a trafficstream with a short lane. Unable to model the short lane.")
                Case 20 : Return Localisation.Translator.Translate("There is a phase constraint between two double green phases, p and q. This constraint will be applied to both periods of green.")
                Case 21 : Return Localisation.Translator.Translate("There is a phase constraint between phases p and q but the two phases never appear in the same stage. This constraint will be ignored.")
                Case 22 : Return Localisation.Translator.Translate("Failed to calculate end of red queue on Arm x, Traffic Stream y within the maximum number of iterations.")
                Case 23 : Return Localisation.Translator.Translate("Flows must be reduced by n percent.")
                Case 24 : Return Localisation.Translator.Translate("Failed to satisfy XMU condition within the maximum number of iterations")
                Case 25 : Return Localisation.Translator.Translate("Unable to find a cycle time for which the junction is within capacity because some of the constraints are incompatible.")
                Case 26 : Return Localisation.Translator.Translate("Unable to find a cycle time for which the junction is within capacity because the junction is heavily overloaded.")
                Case 27 : Return Localisation.Translator.Translate("IG constraint between p and opposed phase pp has been modified to end at the start of opposing phase q instead.")
                Case 28 : Return Localisation.Translator.Translate("Stage s appears in the results as a pseudo-stage.  (The relevant phases appear as part of another stage, or in an interstage) ")
                Case 29 : Return Localisation.Translator.Translate("Phase p and its opposing stream are modelled as early cut-off.")
                Case 30 : Return Localisation.Translator.Translate("Phase p and its opposing stream are modelled as late release.")
                Case 31 : Return Localisation.Translator.Translate("Arm x, Traffic Stream y is opposed, but the proportion of traffic making the offside movement is zero.")
                Case 32 : Return Localisation.Translator.Translate("The maximum number of iterations in the Max Cap objective has been exceeded.")
                Case 33 : Return Localisation.Translator.Translate("The opposed phase p has been converted to an unopposed phase for delay minimisation because the junction is over capacity")
                Case 34 : Return Localisation.Translator.Translate("No minimum delay results can be produced because the opposed phase p has no exclusive right of way phase, but the opposing stream is over capacity")
                Case 35 : Return Localisation.Translator.Translate("The evaluation phase duration for phase p is greater than the evaluation cycle time This indicates that you have tried to enter a phase duration that exceeds the cycle time.  This may occur if you adjust the cycle time after copying evaluation timings.")
                Case 36 : Return Localisation.Translator.Translate("The phases p and q are mutually opposing. Treat any results produced with caution.")
                Case 37 : Return Localisation.Translator.Translate("Arm x, Traffic Stream y is being modelled as an opposed short lane.")
                Case 38 : Return Localisation.Translator.Translate("The flare on Arm x, Traffic Stream y has been ignored because this stream has both opposed and unopposed phases")
                Case 39 : Return Localisation.Translator.Translate("The flare on Arm x, Traffic Stream y has been ignored because this stream is opposed and is also opposing another stream.")
                Case 40 : Return Localisation.Translator.Translate("No Feasible Maximum Capacity Timings can be calculated")
                Case Else : Return Localisation.Translator.Translate("Unknown Error")
            End Select
        End Function

        ''' <summary>
        ''' Builds two fixed-width 80-character records for each sequence. The record marked "6"
        ''' lists the sequence's stage numbers, and the record marked "7" lists each stage's
        ''' minimum. Each record is preceded by a line break, so the result can be appended directly
        ''' to the input text.
        ''' </summary>
        Private Shared Function StageSequencesText(ByVal seqAndStageResults As SignalStageBuilder.StageSequenceResult) As String

            Dim linesBuilder As New System.Text.StringBuilder()
            Dim lineText As String = ""
            Dim i As Integer = 0
            For Each kvp In seqAndStageResults.Sequences
                lineText = Space(80)
                Mid(lineText, 5, 1) = "6"
                ' Only one character is written here, so only the first character of the sequence
                ' key appears in the record.
                Mid(lineText, 10, 1) = kvp.Key
                Mid(lineText, 14, 2) = Format(kvp.Value.Count, "00")
                i = 0
                For Each stageId In kvp.Value
                    Dim stageNumber As Integer = seqAndStageResults.StageIndexs(stageId)
                    ' Each stage takes a 3-column slot starting at column 17. For example, stages
                    ' numbered 2 and 5 are written as "02" at columns 17-18 and "05" at columns
                    ' 20-21.
                    Mid(lineText, 17 + (i * 3), 2) = Format(stageNumber, "00")
                    i += 1
                Next
                linesBuilder.Append(vbCrLf & lineText)

                lineText = Space(80)
                Mid(lineText, 5, 1) = "7"
                Mid(lineText, 10, 1) = "Y"
                i = 0
                For Each stageId In kvp.Value
                    Dim stageLength As Integer = seqAndStageResults.StageMinimums(stageId)
                    ' Positive minimums are written with two digits and negative ones with a
                    ' leading minus sign. For example, 7 becomes "07" and -1 becomes "-1".
                    Mid(lineText, 17 + (i * 3), 2) = Format(stageLength, "00;-0")
                    i += 1
                Next
                linesBuilder.Append(vbCrLf & lineText)
            Next

            Return linesBuilder.ToString

        End Function

        ''' <summary>
        ''' Returns the hourly PCU flow of a link or traffic stream for the given time segment,
        ''' rounded by CInt. A flow of 0.4, for example, becomes 0, and such an item is dropped as
        ''' having no flow. Crossings always return 1, so they are never dropped by that zero-flow
        ''' filter.
        ''' </summary>
        Private Shared Function PriorityStream(ByVal controllingArmOrStreamOrPC As IModelObject, ByVal tsSeg As Integer) As Integer

            If TypeOf controllingArmOrStreamOrPC Is Link Then
                Dim link As Link = controllingArmOrStreamOrPC
                Return CInt(link.Flows.getFlowsObj(tsSeg).TotalFlowPCU.Value.hour)
            ElseIf TypeOf controllingArmOrStreamOrPC Is TrafficStream Then
                Dim tStr As TrafficStream = controllingArmOrStreamOrPC
                Return CInt(tStr.GetFlowAt(tsSeg).TotalFlowPCU.Value.hour)
            ElseIf TypeOf controllingArmOrStreamOrPC Is PedestrianCrossing Then
                ' Priority Stream Value - Set to a low number so it is considered the lowest priority stream that can be connected to any controlling arm
                Return 1
            End If

            ' Any controlling item other than a link, traffic stream or pedestrian crossing ends
            ' the input build with this exception.
            Throw New NotImplementedException("Unknown Controlling Item")

        End Function

        ''' <summary>
        ''' Returns the ID of the phase that controls the item. Every item in the input is mapped to
        ''' a phase letter through this ID.
        ''' </summary>
        Private Shared Function ControllingPhaseId(ByVal controllingArmOrStreamOrPC As IModelObject) As String
            If TypeOf controllingArmOrStreamOrPC Is Link Then
                Dim link As Link = controllingArmOrStreamOrPC
                Return link.Signals.Phase.Value
            ElseIf TypeOf controllingArmOrStreamOrPC Is TrafficStream Then
                Dim tStr As TrafficStream = controllingArmOrStreamOrPC
                Return tStr.Signals.Phase.Value
            ElseIf TypeOf controllingArmOrStreamOrPC Is PedestrianCrossing Then
                Dim pc As PedestrianCrossing = controllingArmOrStreamOrPC
                Return pc.Signals.Phase.Value
            End If
            Throw New NotImplementedException("Unknown Controlling Item")
        End Function

        ''' <summary>
        ''' Returns the hourly saturation flow, which is written as the stream's saturation flow
        ''' field in the input records.
        ''' </summary>
        Private Shared Function GetSaturationFlow(ByVal controllingArmOrStreamOrPC As IModelObject) As Double
            If TypeOf controllingArmOrStreamOrPC Is Link Then
                Dim link As Link = controllingArmOrStreamOrPC
                Return link.SaturationFlow.Value.hour
            ElseIf TypeOf controllingArmOrStreamOrPC Is TrafficStream Then
                Dim tStr As TrafficStream = controllingArmOrStreamOrPC
                Return tStr.SaturationFlow.Value.hour
            ElseIf TypeOf controllingArmOrStreamOrPC Is PedestrianCrossing Then
                ' Saturation Flow - Set to a high number so Pedestrian Crossings can never be selected by Osacdy as the main flow
                Return 10000
            End If
            Throw New NotImplementedException("Unknown Controlling Item")
        End Function

        ''' <summary>
        ''' Returns the initial queue. The input writer multiplies it by 100 before writing it.
        ''' </summary>
        Private Shared Function GetInitialQueue(ByVal controllingArmOrStreamOrPC As IModelObject) As Double
            If TypeOf controllingArmOrStreamOrPC Is Link Then
                Dim link As Link = controllingArmOrStreamOrPC
                Return link.Modelling.Advanced.InitialQueue.Value.value
            ElseIf TypeOf controllingArmOrStreamOrPC Is TrafficStream Then
                Dim tStr As TrafficStream = controllingArmOrStreamOrPC
                Return tStr.Modelling.Advanced.InitialQueue.Value.value
            ElseIf TypeOf controllingArmOrStreamOrPC Is PedestrianCrossing Then
                ' Initial Queue - Set to zero as Pedestrian Crossings can have no queue
                Return 0
            End If
            Throw New NotImplementedException("Unknown Controlling Item")
        End Function

        ''' <summary>
        ''' Reads the result XML and takes the MINIMUM DELAY objective with the lowest weighted
        ''' delay, keeping the first one found when delays are equal. It then replaces the
        ''' controller's sequences, library stages, delays and phase green periods with that run's
        ''' settings. When no such objective exists, it throws an exception listing the distinct
        ''' warning codes found in the file.
        ''' </summary>
        Private Shared Sub ChangeSignalSettings(ByVal signalController As ControllerStream, ByVal xmlFileName As String)

            Dim reader As StreamReader = New StreamReader(xmlFileName)
            Dim xmlString = reader.ReadToEnd()
            reader.Close()
            reader.Dispose()

            Dim xmlDoc As New Xml.XmlDocument
            xmlDoc.LoadXml(xmlString)

            'Get the first optimum run
            Dim optRunNode As Xml.XmlNode = Nothing
            ' This starting value is the ceiling for selection, so a run whose weighted delay is
            ' 99999 or more is never chosen.
            Dim minDelay As Double = 99999.0
            Dim node As Xml.XmlNode

            ' The leading // in the XPath matches Run elements anywhere in the document, so
            ' objectives from every run are compared.
            For Each node In xmlDoc.SelectNodes("//Run/Objective[@Type='MINIMUM DELAY']")
                Dim currentDelay As Double = XmlHelpers.UtilXmlIO.ReadDouble(node.SelectSingleNode("Summary/WeightedDelay"))
                If currentDelay < minDelay Then
                    minDelay = currentDelay
                    optRunNode = node
                End If
            Next

            If optRunNode Is Nothing Then
                Dim analysisErrorCodes As New List(Of Integer)
                ' Warning codes are collected without duplicates and in the order they first
                ' appear, so each message is reported once.
                For Each node In xmlDoc.SelectNodes("//Warning")
                    Dim warningCode As Integer = XmlHelpers.UtilXmlIO.ReadInteger(node.SelectSingleNode("Code"))
                    If analysisErrorCodes.Contains(warningCode) = False Then
                        analysisErrorCodes.Add(warningCode)
                    End If
                Next

                Dim errorMessage As String = Localisation.Translator.Translate("No Results from Phase Optimisation:")

                For Each analysisErrorCode In analysisErrorCodes
                    errorMessage &= vbCrLf & vbCrLf & GetAnalysisErrorCodeText(analysisErrorCode)
                Next

                Throw New Exception(errorMessage)
            End If

            'Clear Sequence and Delays
            signalController.StageSequences.StageSequences.Clear()
            ' Existing sequences, delays and library stages are cleared before any phase result is
            ' read. They are rebuilt from the chosen run, not merged with the old data.
            signalController.Delays.Delays.Clear()

            'Clear library stages
            signalController.StageLibrary.LibraryStages.Clear()

            'Add single default sequence
            Dim newDefaultStageSequence = DataModelUtilities.UtilDataModelModification.CreateAndAttachNode(Of StageSequence)(currentDataFile, signalController.StageSequences, True, False)
            ' The new sequence gets the ID "1", and the controller is pointed at it, so it becomes
            ' the only sequence in use.
            newDefaultStageSequence.UniqueID.Value = "1"
            signalController.UseSequence.Value = "1"


            ' The controller model is built after the clearing above. Its derived stages, library
            ' stages, delays and banned changes are then cleared as well, so only the phase green
            ' periods set below remain as input.
            Dim sType As New SignalControllerModel(currentDataFile, signalController)
            sType.ApplyFirstStageSequence()
            sType.ResultantStages.Clear()
            sType.LibraryStages.Clear()
            sType.Delays.Clear()
            ControllerStreamTools.ClearBannedChanges(signalController)


            ' Reset Green Periods for each phases
            For Each phase In sType.Phases.Values
                phase.GreenPeriods.Clear()
            Next

            ' Process each phase setting from the XML document
            Dim signalSettingsNode As Xml.XmlNode = optRunNode.SelectSingleNode("SignalSettings")
            ' Each Phase element may carry up to two green periods. A period is added only when
            ' both its start and its end text are non-empty.
            For Each node In signalSettingsNode.SelectNodes("Phase")
                Dim startTime As String = node.SelectSingleNode("StartTime").InnerText.Trim
                Dim endTime As String = node.SelectSingleNode("EndTime").InnerText.Trim
                Dim startTime2 As String = node.SelectSingleNode("StartTime2").InnerText.Trim
                Dim endTime2 As String = node.SelectSingleNode("EndTime2").InnerText.Trim
                Dim phaseNumber As Integer = XmlHelpers.UtilXmlIO.ParseInteger(node.Attributes("Number").InnerText)
                ' The phase number in the XML is the 1-based index assigned while the input was
                ' written. A number that was not assigned raises KeyNotFoundException here.
                Dim phaseInfo As PhaseMapping = phasesByIndex(phaseNumber)

                ' Process the Green Periods for this phase
                If startTime <> "" And endTime <> "" Then
                    ' Times are parsed as Double and then rounded by CInt. For example, 12.5
                    ' becomes 12, because CInt rounds halves to the nearest even number.
                    Dim greenStartTime As Integer = CInt(XmlHelpers.UtilXmlIO.ParseDouble(startTime))
                    Dim greenEndTime As Integer = CInt(XmlHelpers.UtilXmlIO.ParseDouble(endTime))
                    sType.Phases(phaseInfo.TransytPhaseId).GreenPeriods.Add(New PhaseGreenPeriod(sType, phaseInfo.TransytPhaseId, greenStartTime, greenEndTime))
                End If

                ' Process the second Green Period for this phase
                If startTime2 <> "" And endTime2 <> "" Then
                    Dim greenStartTime2 As Integer = CInt(XmlHelpers.UtilXmlIO.ParseDouble(startTime2))
                    Dim greenEndTime2 As Integer = CInt(XmlHelpers.UtilXmlIO.ParseDouble(endTime2))
                    sType.Phases(phaseInfo.TransytPhaseId).GreenPeriods.Add(New PhaseGreenPeriod(sType, phaseInfo.TransytPhaseId, greenStartTime2, greenEndTime2))
                End If
            Next

            ' Refresh and save once the timings/green periods have been loaded..
            sType.RefreshBannedStageChanges()
            ' Banned stage changes are refreshed from the new green periods before the model is
            ' saved, so the saved controller reflects the loaded timings.
            sType.SaveToModel()

        End Sub

#End Region

#Region "Writing the Input file for OSCADY PRO"

        ''' <summary>
        ''' Builds the optimiser's input as fixed-width text records, each marked by a single digit
        ''' at column 5. The records cover the title and options, cycle time and counts, one record
        ''' per controlling item, minimum greens, the intergreen matrix, stages, maximum greens, and
        ''' the stage sequences. Along the way it rebuilds the shared phase dictionaries, which give
        ''' each active phase a 1-based index and a letter.
        ''' </summary>
        Private Shared Function WriteInputFilegOSCDPro(ByVal signalController As ControllerStream, ByVal isFullCyclePhaseOptimisation As Boolean, ByVal timeSegment As Integer) As String

            ' The data file comes from the shared field, so the caller must set currentDataFile
            ' first.
            Dim dataFile As DataFileTransyt = currentDataFile
            Dim text As String
            Dim line As String
            Dim column As Integer
            Dim stagePhaseCount As Integer
            Dim phaseCount As Integer
            Dim stageResult As SignalStageBuilder.StageSequenceResult
            Dim links As ICollection(Of Link)
            Dim streams As ICollection(Of TrafficStream)
            Dim crossings As ICollection(Of PedestrianCrossing)
            Dim controllingItems As List(Of IModelObject)
            Dim phaseIndex As Integer

            ' In full-cycle mode, the stages come from the controller's first stage sequence as it
            ' stands, forming a single sequence with the key "1". Otherwise, SignalStageBuilder
            ' generates the stages and sequences.
            If isFullCyclePhaseOptimisation Then
                Dim controllerModel As New SignalControllerModel(dataFile, signalController)
                controllerModel.ApplyFirstStageSequence()
                Dim stages As New Dictionary(Of String, List(Of String))
                Dim stageMinimums As New Dictionary(Of String, Integer)
                Dim sequences As New Dictionary(Of String, List(Of String))
                Dim sequence As New List(Of String)
                ' Every resultant stage is added to the sequence in order, repeats included. The
                ' phases and minimum of each library stage are recorded only once, the first time
                ' that stage is seen.
                For Each resultantStage As GuiResultantStage In controllerModel.ResultantStages
                    sequence.Add(resultantStage.LibraryStageID)
                    Dim libraryStageId As String = resultantStage.LibraryStage.Id
                    If Not stages.ContainsKey(libraryStageId) Then
                        stages.Add(libraryStageId, New List(Of String)(resultantStage.LibraryStage.PhaseIds))
                        stageMinimums.Add(libraryStageId, resultantStage.LibraryStage.UserStageMinimum)
                    End If
                Next
                sequences.Add("1", sequence)
                stageResult = New SignalStageBuilder.StageSequenceResult(stages, stageMinimums, sequences)
            Else
                stageResult = New SignalStageBuilder().BuildStageResult(signalController, currentDataFile, 30)
            End If

            If stageResult.Sequences.Count = 0 Then
                Throw New Exception("No sequences!")
            End If

            links = dataFile.TransytData.Network.GetLinksFromControllerStreamID(signalController.UniqueID.Value)
            streams = dataFile.TransytData.Network.GetTrafficStreams(signalController.UniqueID.Value)
            crossings = dataFile.TransytData.Network.GetPedestrianCrossings(signalController.UniqueID.Value)
            controllingItems = New List(Of IModelObject)

            For Each link As Link In links
                controllingItems.Add(link)
            Next
            For Each stream As TrafficStream In streams
                controllingItems.Add(stream)
            Next
            For Each crossing As PedestrianCrossing In crossings
                controllingItems.Add(crossing)
            Next

            ' Remove controlling items without any flow
            For Each item As IModelObject In New List(Of IModelObject)(controllingItems)
                If PriorityStream(item, timeSegment) = 0 Then
                    controllingItems.Remove(item)
                End If
            Next

            If controllingItems.Count = 0 Then
                Throw New Exception(Localisation.Translator.Translate("Please check that this controller stream controls at least one link/stream, and that there is a non-zero flow on each of these links/streams."))
            End If

            ' The dictionaries are replaced, not cleared, so mappings from a previous controller
            ' cannot carry over.
            phasesByTransytId = New Dictionary(Of String, PhaseMapping)
            phasesByIndex = New Dictionary(Of Integer, PhaseMapping)
            phaseIndex = 1

            For Each item As IModelObject In controllingItems
                Dim phaseId As String = ControllingPhaseId(item)
                Dim phase As SignalPhase = signalController(phaseId)
                If phase Is Nothing Then
                    Throw New Exception(String.Format(Localisation.Translator.Translate("Missing Phase {0}"), phaseId))
                End If
                ' Phases get indexes in the order they are first reached: links first, then
                ' traffic streams, then crossings. Several items controlled by the same phase
                ' share one mapping.
                If Not phasesByTransytId.ContainsKey(phaseId) Then
                    Dim newMapping As New PhaseMapping(phaseId, phaseIndex, phase)
                    phasesByTransytId.Add(newMapping.TransytPhaseId, newMapping)
                    phasesByIndex.Add(newMapping.PhaseIndex, newMapping)
                    phaseIndex += 1
                End If
            Next

            ' The limit of 25 keeps phase letters in the range "A" to "Y", since the letter is
            ' Chr(64 + index).
            If phasesByTransytId.Count > 25 Then
                Throw New Exception(Localisation.Translator.Translate("Too many Active Phases. Combine some before continuing."))
            End If

            ' Title and options
            text = "(title)"
            line = Space(80)
            Mid(line, 10, 1) = "0"
            Mid(line, 15, 1) = "0"
            Mid(line, 16, 5) = Format(-1, "000.0")
            Mid(line, 24, 2) = "-1"
            Mid(line, 30, 1) = ""
            Mid(line, 35, 1) = "1"
            Mid(line, 40, 1) = "1"
            Mid(line, 45, 1) = "1"
            Mid(line, 55, 1) = "1"
            text = text & vbCrLf & line

            ' Cycle times and counts
            line = Space(80)
            Mid(line, 5, 1) = "1"
            Mid(line, 8, 3) = Format(signalController.CycleTime.Value, "000")
            Mid(line, 13, 3) = Format(signalController.CycleTime.Value, "000")
            Mid(line, 19, 2) = Format(controllingItems.Count, "00")
            Mid(line, 24, 2) = Format(phasesByIndex.Count, "00")
            Mid(line, 28, 3) = Format(stageResult.Stages.Count, "000")
            Mid(line, 33, 3) = Format(stageResult.Sequences.Count, "000")
            Mid(line, 36, 1) = "S"
            ' A length of 45 runs past the field, but Mid replaces no more characters than the
            ' replacement has. So the five-digit segment length fills only columns 41 to 45.
            Mid(line, 41, 45) = Format(dataFile.TransytData.Network.NetworkOptions.NetworkTimings.TimeSegmentLength.Value, "00000")
            Mid(line, 50, 1) = "P"
            phaseCount = phasesByTransytId.Count
            Mid(line, 54, 2) = Format(phaseCount, "00")
            Mid(line, 60, 1) = "4"
            Mid(line, 63, 3) = "1.0"
            Mid(line, 70, 1) = "N"
            Mid(line, 75, 1) = "N"
            Mid(line, 80, 1) = "N"
            text = text & vbCrLf & line

            ' Streams
            For Each arm As IModelObject In controllingItems
                ' Each controlling item becomes one record of 120 characters: phase letter at
                ' column 15, flow at columns 16-20, and saturation flow at columns 21-25.
                line = Space(120)
                Mid(line, 5, 1) = "2"
                Dim armMapping As PhaseMapping = phasesByTransytId(ControllingPhaseId(arm))
                Mid(line, 15, 1) = armMapping.OscadyPhaseId
                Dim flow As Integer = PriorityStream(arm, timeSegment)
                Mid(line, 16, 5) = Format(flow, "00000")
                ' For a pedestrian crossing, GetSaturationFlow returns 10000, which is written as
                ' "10000".
                Dim saturationFlow As Integer = CInt(GetSaturationFlow(arm))
                Mid(line, 21, 5) = Format(saturationFlow, "00000")
                Mid(line, 33, 3) = "090"
                Mid(line, 36, 5) = Format(0, "00000")
                Dim initialQueue As Integer = CInt(GetInitialQueue(arm) * 100)
                ' The initial queue is scaled by 100 before CInt rounds it, so 3 is written as
                ' "00300".
                Mid(line, 56, 5) = Format(initialQueue, "00000")
                Mid(line, 62, 4) = "0100"
                Mid(line, 70, 1) = "V"
                Mid(line, 72, 4) = "0000"
                Mid(line, 86, 5) = Format(1, "00.00")
                text = text & vbCrLf & line
            Next

            ' Phase minimum greens
            line = Space(80)
            For Each minimumMapping As PhaseMapping In phasesByTransytId.Values
                Mid(line, 5, 1) = "3"
                ' Phases with index 15 and above wrap to a second record. For example, index 16
                ' gives column 2, whose letter sits at character 12 and whose minimum green sits
                ' at characters 14-15.
                column = CInt(IIf(minimumMapping.PhaseIndex < 15, minimumMapping.PhaseIndex, minimumMapping.PhaseIndex - 15 + 1))
                Mid(line, 7 + (column - 1) * 5, 1) = minimumMapping.OscadyPhaseId
                Mid(line, 9 + (column - 1) * 5, 2) = Format(minimumMapping.xphase.MinimumGreen.Value, "00")
                Mid(line, 11 + (column - 1) * 5, 1) = " "
                ' The record is written out after the 14th phase. When there are exactly 14
                ' phases, that flush has already emitted the only record, so the test below skips
                ' a second write.
                If minimumMapping.PhaseIndex = 14 Then
                    text = text & vbCrLf & line
                    line = Space(80)
                End If
            Next
            If phasesByTransytId.Count <> 14 Then
                text = text & vbCrLf & line
            End If

            ' Intergreen matrix
            For Each fromPhase As PhaseMapping In phasesByTransytId.Values
                line = Space(80)
                For Each toPhase As PhaseMapping In phasesByTransytId.Values
                    Mid(line, 5, 1) = "4"
                    column = CInt(IIf(toPhase.PhaseIndex < 15, toPhase.PhaseIndex, toPhase.PhaseIndex - 15 + 1))
                    Dim intergreen As IGelement = signalController.IntergreenMatrix.FromToElement(fromPhase.TransytPhaseId, toPhase.TransytPhaseId)
                    Dim reverseIntergreen As IGelement = signalController.IntergreenMatrix.FromToElement(toPhase.TransytPhaseId, fromPhase.TransytPhaseId)
                    Dim intergreenValue As Integer = -1
                    Dim reverseIntergreenValue As Integer = -1
                    If reverseIntergreen IsNot Nothing Then
                        reverseIntergreenValue = reverseIntergreen.Value.Value
                    End If
                    If intergreen IsNot Nothing Then
                        intergreenValue = intergreen.Value.Value
                    End If
                    ' A missing intergreen whose reverse exists is written as 0. For example, if A
                    ' to B is missing and B to A is 5, then A to B is written as "000". When both
                    ' directions are missing, it stays -1.
                    If reverseIntergreenValue >= 0 And intergreenValue < 0 Then
                        intergreenValue = 0
                    End If
                    If intergreenValue = -1 Then
                        ' A missing intergreen fills the whole 5-character cell with "-9999". A
                        ' present value is written as three digits in the right-hand part of the
                        ' cell.
                        Mid(line, 6 + (column - 1) * 5, 5) = "-9999"
                    Else
                        Mid(line, 8 + (column - 1) * 5, 3) = Format(intergreenValue, "000")
                    End If
                    If toPhase.PhaseIndex = 14 Then
                        text = text & vbCrLf & line
                        line = Space(80)
                    End If
                Next
                If phasesByTransytId.Count <> 14 Then
                    text = text & vbCrLf & line
                End If
            Next

            ' Stages
            For Each stage As KeyValuePair(Of String, List(Of String)) In stageResult.Stages
                Dim stageIndex As Integer = stageResult.StageIndexs(stage.Key)
                line = Space(120)
                Mid(line, 5, 1) = "5"
                ' The stage number is not zero-padded. Stage 3 is written as "3" in column 9
                ' alone, while stage 12 fills columns 9-10.
                Mid(line, 9, 2) = CStr(stageIndex)
                stagePhaseCount = 0
                For Each stagePhaseId As String In stage.Value
                    If phasesByTransytId.ContainsKey(stagePhaseId) Then
                        Dim stagePhase As PhaseMapping = phasesByTransytId(stagePhaseId)
                        ' With no length given, Mid replaces as many characters as the replacement
                        ' has, so only the phase letter is written, at 5-column steps from column
                        ' 15.
                        Mid(line, 15 + stagePhaseCount * 5) = stagePhase.OscadyPhaseId
                        stagePhaseCount += 1
                    End If
                Next
                text = text & vbCrLf & line
            Next

            ' Phase maximum greens
            For Each maximumMapping As PhaseMapping In phasesByTransytId.Values
                line = Space(80)
                Mid(line, 5, 1) = "1"
                Mid(line, 9, 2) = Format(maximumMapping.PhaseIndex, "00")
                Mid(line, 16, 5) = Format(maximumMapping.xphase.MaximumGreen.Value, "00000")
                text = text & vbCrLf & line
            Next

            ' The sequence records begin with their own line break, so they join the text without
            ' a separator.
            text &= StageSequencesText(stageResult)
            Return text

        End Function

        ''' <summary>
        ''' Links a phase ID from the model to the 1-based index and the letter used for it in the
        ''' optimiser input, and keeps the phase for its minimum and maximum greens.
        ''' </summary>
        Private Class PhaseMapping

            Public ReadOnly Property TransytPhaseId As String
            Public ReadOnly Property OscadyPhaseId As String
            Public ReadOnly Property PhaseIndex As Integer
            Public ReadOnly Property xphase As SignalPhase

            Public Sub New(ByVal transytPhaseIdIn As String, ByVal phaseIndexIn As Integer, ByVal xphaseIn As SignalPhase)
                TransytPhaseId = transytPhaseIdIn
                PhaseIndex = phaseIndexIn
                ' The letter is derived from the index. Index 1 gives "A", index 2 gives "B", and
                ' the 25-phase limit ends at "Y".
                OscadyPhaseId = CStr(Chr(64 + PhaseIndex))
                xphase = xphaseIn
            End Sub

        End Class

#End Region

    End Class

End Namespace
