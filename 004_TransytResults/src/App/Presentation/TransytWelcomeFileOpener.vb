' Builds a new TRANSYT file from a template chosen in the welcome dialog, or defers to the non-GUI
' creation when no dialog is wanted. An OK result loads the template through LoadFile. A library
' template is then reset to the user's settings: its name is cleared, the driving side is mirrored
' if needed, and default units, options and parsed acceleration values are applied, followed by
' OnCreated and a refresh. A cancel with the new-file choice gives a blank file. Any other result
' gives Nothing, which OpenNewFile treats as cancelled.
Namespace App.Presentation

    Friend Class TransytWelcomeFileOpener
        Inherits App.RouteCreation.TransytFileOpener

        ' declare function for showing welcome screen
        Public Overrides Function CreateNewFile(ByVal showWelcomeScreen As Boolean, ByVal automatedTest As Boolean) As Framework.DataFileNS.DataFile
            ' The inherited CreateNewFile returns a blank file and throws only when the welcome
            ' screen is requested, which this branch never passes.
            If Not showWelcomeScreen Then
                Return MyBase.CreateNewFile(showWelcomeScreen, automatedTest)
            Else
                ' The Using block disposes the dialog on every return path, including the
                ' blank-file and Nothing results.
                Using welcomeDialog As New FrameworkGui.Forms.frmFileTemplate
                Dim dr As System.Windows.Forms.DialogResult
                dr = welcomeDialog.ShowDialog(App.Managers.AppManagers.MainForm)

                If dr = Windows.Forms.DialogResult.OK Then
                    ' LoadFile runs the template through CreateFile and VerifyData and records its
                    ' folder as the last file folder.
                    Dim newFile As Global.TRANSYT.DataFileNS.DataFileTransyt = LoadFile(welcomeDialog.SelectedTemplate.FileName, automatedTest)
                    ' A non-library template skips all of these adjustments and is returned as
                    ' loaded, file name included.
                    If welcomeDialog.LibraryFile Then
                        ' Advanced mode is only ever switched on here. A template saved in
                        ' advanced mode stays in advanced mode even when the setting is off.
                        If App.Common.AppHost.SettingsFramework.AdvancedModeByDefault Then
                            newFile.TransytData.Mode.AdvancedMode.Value = True
                        End If

                        ' clean the file name if coming from library 
                        newFile.FileName.FileName = Nothing

                        ' The enumerator is passed through GetIdValue and written back. The
                        ' acceleration values below use the same pattern followed by
                        ' UtilXmlIO.ParseDouble.
                        newFile.TransytData.FileDescription.Enumerator.Value = App.Serialization.XmlHelpers.UtilXml.GetIdValue(newFile.TransytData.FileDescription.Enumerator)

                        Dim currentDrivingSide As TransytResults.DrivingSideSetting.DrivingSide = newFile.TransytData.FileDescription.DrivingSide.Value
                        Dim defaultDrivingSide As TransytResults.DrivingSideSetting.DrivingSide = TransytResults.DrivingSideSetting.DrivingSide.Left
                        ' The setting maps DriveOnRight to Right and DriveOnLeft to Left. Any
                        ' other value throws, and no file is returned.
                        Select Case App.Common.AppHost.SettingsFramework.DefaultDrivingSide
                            Case Framework.Utilities.App_Options.EnumDefaultDrivingSide.DriveOnRight
                                defaultDrivingSide = TransytResults.DrivingSideSetting.DrivingSide.Right
                            Case Framework.Utilities.App_Options.EnumDefaultDrivingSide.DriveOnLeft
                                defaultDrivingSide = TransytResults.DrivingSideSetting.DrivingSide.Left
                            Case Else : Throw New NotImplementedException("Unknown Default Driving Side")
                        End Select


                        ' The layout is mirrored only when the sides differ. A left-hand template
                        ' with the DriveOnRight setting is mirrored and swapped; a right-hand
                        ' template is left alone.
                        If defaultDrivingSide <> currentDrivingSide Then
                            'change the file to the default setting

                            TRANSYT_GUI.Forms.frmFileMerge.MirrorLayoutAndSwapDrivingSide(newFile)

                        End If
                        ' clear Link Text AX Path to avoid showing prompt of changing these settings when loading saved screen 
                        newFile.TransytData.Netcon.Settings.Texts.LinkText.LinkTextAXPath.Value = ""

                        ' set up default units
                        newFile.TransytData.Options.Units.CostUnits.Value = App.Startup.AppState.settings.CostUnit
                        ' Cost units and the Chilean PDM option are taken from the user's settings
                        ' and overwrite whatever the template held.
                        newFile.TransytData.Network.NetworkOptions.TrafficOptions.UseChileanPDM.Value = App.Startup.AppState.settings.EnableChileanPdmOption

                        ' force dispersal type to the default
                        newFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.DispersalType.Value = TransytResults.DispersionSetting.DispersionType.Default



                        ' clean up the accelerations.
                        newFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Acceleration.Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(App.Serialization.XmlHelpers.UtilXml.GetIdValue(newFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Acceleration))
                        newFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Acceleration.Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(App.Serialization.XmlHelpers.UtilXml.GetIdValue(newFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.BusParameters.Acceleration))

                        ' The bus and tram acceleration of each arm's traffic streams, and of each
                        ' link, get the same GetIdValue and ParseDouble treatment.
                        For Each arm As TRANSYTDataModel.TRANSYTData.Arm In newFile.TransytData.Network.Arms.Arms
                            For Each tfs As TRANSYTDataModel.TRANSYTData.TrafficStream In arm.TrafficStreams.TrafficStreams
                                tfs.Buses.Advanced.Acceleration.Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(App.Serialization.XmlHelpers.UtilXml.GetIdValue(tfs.Buses.Advanced.Acceleration))
                                tfs.Trams.Advanced.Acceleration.Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(App.Serialization.XmlHelpers.UtilXml.GetIdValue(tfs.Trams.Advanced.Acceleration))

                            Next
                        Next

                        For Each lnk As TRANSYTDataModel.TRANSYTData.Link In newFile.TransytData.Network.Links.Links
                            lnk.Modelling.Advanced.BusAcceleration.Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(App.Serialization.XmlHelpers.UtilXml.GetIdValue(lnk.Modelling.Advanced.BusAcceleration))
                            lnk.Modelling.Advanced.TramAcceleration.Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(App.Serialization.XmlHelpers.UtilXml.GetIdValue(lnk.Modelling.Advanced.TramAcceleration))

                        Next

                        newFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Acceleration.Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(App.Serialization.XmlHelpers.UtilXml.GetIdValue(newFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Acceleration))
                        newFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Acceleration.Value = App.Serialization.XmlHelpers.UtilXmlIO.ParseDouble(App.Serialization.XmlHelpers.UtilXml.GetIdValue(newFile.TransytData.Network.NetworkOptions.TrafficOptions.Advanced.TramParameters.Acceleration))

                        ' OnCreated and the refresh come after every edit, so listeners see the
                        ' finished file.
                        newFile.OnCreated()
                        newFile.RaiseRefresh(True, Me)

                    End If

                    ' Library and non-library templates both return here, so a dialog that returns
                    ' OK always gives the loaded file.
                    Return newFile

                ElseIf dr = Windows.Forms.DialogResult.Cancel And welcomeDialog.NewFileSelected Then
                    ' A cancelled dialog with the new-file choice still gives a blank file rather
                    ' than Nothing.
                    Return New Global.TRANSYT.DataFileNS.DataFileTransyt(True)
                Else
                    Return Nothing
                End If
                End Using
            End If
        End Function

    End Class
End Namespace
