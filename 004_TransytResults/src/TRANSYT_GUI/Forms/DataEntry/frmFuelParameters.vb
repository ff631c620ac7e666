' Shows and edits the fuel consumption coefficients held in a TRANSYT data file, and can overwrite
' them with values extrapolated to a chosen year. After the form loads, the grid is switched
' between editable and read-only according to the fuel consumption option, and is then rebuilt
' from the first FuelParameters entry. The grid has one row per vehicle class, with a header,
' proportion, mean weight, the A to D coefficients, the E coefficient mode and E. The extrapolate
' button asks for a year, fills that same first entry from EmissionsModel for that year, and then
' raises a refresh on the data file.
Imports TransytResults
Imports GridControls
Imports CellFormatting
Imports VehicleEmissions
Imports Core
Imports Utilities
Imports ItemEditors
Imports AuditTrail

Namespace TRANSYT_GUI.Forms.DataEntry
Friend Class frmFuelParameters
    Inherits TRANSYT_GUI.Forms.frmCommonTemplate

    ''' <summary>
    ''' Returns the base class's dataFile as DataFileTransyt, so a data file of any other type fails
    ''' the conversion when this property is read.
    ''' </summary>
    Public ReadOnly Property dataFileTransyt() As TRANSYT.DataFileNS.DataFileTransyt
        Get
            Return dataFile
        End Get
    End Property

    Public Sub New(ByVal dataFileIn As Framework.DataFileNS.DataFile)
        ' The base constructor stores dataFileIn as dataFile, which the grid setup below and every
        ' other member read.
        MyBase.New(dataFileIn)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

        Localisation.Translator.TranslateFormAndComponents(Me, components)

        ' The grid is given the data file before the first OnRefresh call, so it already has its
        ' file when the form first refreshes.
        dgvFuelYear.SetDataFile(dataFile)

        OnRefresh(True, Me)
    End Sub

    ''' <summary>
    ''' Adds nothing to the base setup; the grid is built in SetupAfterLoad instead.
    ''' </summary>
    Protected Overrides Sub SetupControls()
        MyBase.SetupControls()

    End Sub

    ' SetupAfterLoad
    '
    ' Enables the description, the extrapolation button and the grid according
    ' to whether fuel consumption is enabled.
    Protected Overrides Sub SetupAfterLoad()
        txtDescription.Enabled = dataFileTransyt.TransytData.Options.ModelAndResults.EnableFuelConsumption.Value
        cmdExtrapolateFuelParameters.Enabled = txtDescription.Enabled

        ' The grid is rebuilt just after this in both states, so a disabled option still shows its
        ' values, but read-only.
        dgvFuelYear.SetReadOnlyState(Not txtDescription.Enabled)

        SetupDataGrid()
    End Sub


    ''' <summary>
    ''' Builds one row per vehicle class from the first FuelParameters entry and hands a
    ''' column-to-row-to-cell map to the grid; with no entry, the grid is disabled and shows a
    ''' placeholder string instead.
    ''' </summary>
    Private Sub SetupDataGrid()
        Dim pFuelConsumption As FuelConsumptionOptions = dataFileTransyt.TransytData.Network.NetworkOptions.FuelConsumption
        Dim pFuelParam As FuelParameters = System.Linq.Enumerable.FirstOrDefault(Of FuelParameters)(pFuelConsumption.FuelParameterss)
        If pFuelParam Is Nothing Then
            dgvFuelYear.Enabled = False
            dgvFuelYear.DefaultGridString = Localisation.Translator.Translate("No Fuel Parameters")
            Exit Sub
        End If

        dgvFuelYear.Enabled = True

        Dim pProportion As SchemaColumn = New SchemaColumn(dataFile, Localisation.Translator.Translate("Proportion"))
        Dim pMeanWeight As SchemaColumn = New SchemaColumn(dataFile, Localisation.Translator.Translate("Mean Weight"))
        Dim pVehicleClass As SchemaColumn = New SchemaColumn(dataFile, Localisation.Translator.Translate("Vehicle Class"))
        ' The CarDiesel schema nodes only supply the column definitions for A to E; each row later
        ' appends the column's _xPath to its own class name, so every class reads its own
        ' coefficient.
        Dim pParamA As SchemaColumn = New SchemaColumn(dataFile, App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/NetworkOptions/FuelConsumption/FuelParameters/CarDiesel/A"), "A")
        Dim pParamB As SchemaColumn = New SchemaColumn(dataFile, App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/NetworkOptions/FuelConsumption/FuelParameters/CarDiesel/B"), "B")
        Dim pParamC As SchemaColumn = New SchemaColumn(dataFile, App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/NetworkOptions/FuelConsumption/FuelParameters/CarDiesel/C"), "C")
        Dim pParamD As SchemaColumn = New SchemaColumn(dataFile, App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/NetworkOptions/FuelConsumption/FuelParameters/CarDiesel/D"), "D")
        Dim pParam_eCoeffMode As SchemaColumn = New SchemaColumn(dataFile, App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/NetworkOptions/FuelConsumption/FuelParameters/CarDiesel/ECoefficientMode"), "ECoefficientMode")
        Dim pParamE As SchemaColumn = New SchemaColumn(dataFile, App.Common.AppHost.ElvitroApplication.Schema.FindSchemaNode("*/TRANSYTNetwork/NetworkOptions/FuelConsumption/FuelParameters/CarDiesel/E"), "E")
        ' This list fixes which columns exist and the order in which they are registered in
        ' pDataArray.
        Dim pColumnDescriptions As List(Of SchemaColumn) = New List(Of SchemaColumn)
        pColumnDescriptions.Add(pVehicleClass)
        pColumnDescriptions.Add(pProportion)
        pColumnDescriptions.Add(pMeanWeight)
        pColumnDescriptions.Add(pParamA)
        pColumnDescriptions.Add(pParamB)
        pColumnDescriptions.Add(pParamC)
        pColumnDescriptions.Add(pParamD)
        pColumnDescriptions.Add(pParam_eCoeffMode)
        pColumnDescriptions.Add(pParamE)

        ' Each class from AllVehicleClasses gets one DataNodeRow keyed by its Axis value; the
        ' Proportion and MeanWeight lookups below must parse to one of these keys, or the
        ' dictionary indexer throws.
        Dim pClassesInDataModel As Dictionary(Of Axis, DataNodeRow) = New Dictionary(Of Axis, DataNodeRow)
        For Each pClassEnum As Axis In VehicleClassConverter.AllVehicleClasses()
            pClassesInDataModel.Add(pClassEnum, New DataNodeRow(DataModelUtilities.UtilDataModelXPathHelper.SelectNode(pFuelParam, VehicleClassConverter.FormatVehicleClass(pClassEnum))))
        Next

        Dim pDataArray As New Dictionary(Of SchemaColumn, Dictionary(Of DataNodeRow, CellFormatter))
        For Each pColumn As SchemaColumn In pColumnDescriptions
            pDataArray.Add(pColumn, New Dictionary(Of DataNodeRow, CellFormatter))
        Next

        ' Proportion values are reference properties of FuelConsumption, not children of
        ' FuelParameters, so each row is found by taking the name, stripping "Proportion" and
        ' parsing what is left; for CarDieselProportion, ParseVehicleClass receives CarDiesel.
        For Each pProfile As IDataItem In DataModelUtilities.UtilDataModelExploring.GetReferenceProperties(pFuelConsumption)
            If pProfile.Schema.Name.Contains("Proportion") Then
                Dim pDataValue As CellFormatter = New ValidatedCellFormatter(dataFile, DataItemEditorFactory.Create(dataFile, pProfile))
                ' Add throws if two properties resolve to the same class, so each class may have
                ' at most one Proportion property.
                pDataArray(pProportion).Add(pClassesInDataModel(VehicleClassConverter.ParseVehicleClass(pProfile.Schema.Name.Replace("Proportion", ""))), pDataValue)
            End If
        Next
        ' Mean weights are matched in the same way as proportions, using the text that remains
        ' once "MeanWeight" is removed from the property name.
        For Each pProfile As IDataItem In DataModelUtilities.UtilDataModelExploring.GetReferenceProperties(pFuelConsumption)
            If pProfile.Schema.Name.Contains("MeanWeight") Then
                Dim pDataValue As CellFormatter = New ValidatedCellFormatter(dataFile, DataItemEditorFactory.Create(dataFile, pProfile))
                pDataArray(pMeanWeight).Add(pClassesInDataModel(VehicleClassConverter.ParseVehicleClass(pProfile.Schema.Name.Replace("MeanWeight", ""))), pDataValue)
            End If
        Next

        ' The first column holds a translated, non-editable header for each class, using the same
        ' row objects as the data cells so that they line up.
        For Each pClassEnumPair As KeyValuePair(Of Axis, DataNodeRow) In pClassesInDataModel
            pDataArray(pVehicleClass).Add(pClassEnumPair.Value, New HeaderCellFormatter(Localisation.Translator.Translate(VehicleClassConverter.FormatVehicleClass(pClassEnumPair.Key))))
        Next

        For Each pClassEnumPair As KeyValuePair(Of Axis, DataNodeRow) In pClassesInDataModel
            ' The key is "<formatted class>/<column _xPath>", so the single CarDiesel-based column
            ' definition resolves to each class's own coefficient item.
            Dim pFuelParameter As IDataItem = DataModelUtilities.UtilDataModelXPathHelper.SelectKey(pFuelParam, String.Format("{0}/{1}", VehicleClassConverter.FormatVehicleClass(pClassEnumPair.Key), pParamA._xPath))
            pDataArray(pParamA).Add(pClassEnumPair.Value, New ValidatedCellFormatter(dataFile, DataItemEditorFactory.Create(dataFile, pFuelParameter)))
            Dim pFuelParameterB As IDataItem = DataModelUtilities.UtilDataModelXPathHelper.SelectKey(pFuelParam, String.Format("{0}/{1}", VehicleClassConverter.FormatVehicleClass(pClassEnumPair.Key), pParamB._xPath))
            pDataArray(pParamB).Add(pClassEnumPair.Value, New ValidatedCellFormatter(dataFile, DataItemEditorFactory.Create(dataFile, pFuelParameterB)))
            Dim pFuelParameterC As IDataItem = DataModelUtilities.UtilDataModelXPathHelper.SelectKey(pFuelParam, String.Format("{0}/{1}", VehicleClassConverter.FormatVehicleClass(pClassEnumPair.Key), pParamC._xPath))
            pDataArray(pParamC).Add(pClassEnumPair.Value, New ValidatedCellFormatter(dataFile, DataItemEditorFactory.Create(dataFile, pFuelParameterC)))
            Dim pFuelParameterD As IDataItem = DataModelUtilities.UtilDataModelXPathHelper.SelectKey(pFuelParam, String.Format("{0}/{1}", VehicleClassConverter.FormatVehicleClass(pClassEnumPair.Key), pParamD._xPath))
            pDataArray(pParamD).Add(pClassEnumPair.Value, New ValidatedCellFormatter(dataFile, DataItemEditorFactory.Create(dataFile, pFuelParameterD)))
            Dim pFuelParameter_eCoeffMode As IDataItem = DataModelUtilities.UtilDataModelXPathHelper.SelectKey(pFuelParam, String.Format("{0}/{1}", VehicleClassConverter.FormatVehicleClass(pClassEnumPair.Key), pParam_eCoeffMode._xPath))
            pDataArray(pParam_eCoeffMode).Add(pClassEnumPair.Value, New ValidatedCellFormatter(dataFile, DataItemEditorFactory.Create(dataFile, pFuelParameter_eCoeffMode)))
            Dim pFuelParameterE As IDataItem = DataModelUtilities.UtilDataModelXPathHelper.SelectKey(pFuelParam, String.Format("{0}/{1}", VehicleClassConverter.FormatVehicleClass(pClassEnumPair.Key), pParamE._xPath))
            pDataArray(pParamE).Add(pClassEnumPair.Value, New ValidatedCellFormatter(dataFile, DataItemEditorFactory.Create(dataFile, pFuelParameterE)))
        Next

        ' The grid receives the finished map in a single call, after every column has a cell for
        ' every class row that was filled.
        dgvFuelYear.ApplyDisplayedData(pDataArray)
    End Sub

    ''' <summary>
    ''' Runs in four steps: it asks for a target year, logs the action, writes the coefficients for
    ''' that year into the first FuelParameters entry, and then raises a refresh.
    ''' </summary>
    Private Sub cmdExtrapolateFuelParameters_Click(sender As Object, e As EventArgs) Handles cmdExtrapolateFuelParameters.Click
        'Extrapolates fuel params to later years, where there is no WebTAG data
        Dim pResult As String = Nothing
        ' pYearInt holds the offset from 2010, and -1 keeps the loop running; the range 0 to 25
        ' accepts 2010 to 2035, so 2020 becomes 10 and is accepted, while 2040 becomes 30 and is
        ' asked for again.
        Dim pYearInt As Integer = -1
        While pYearInt < 0 Or pYearInt > 25
            pResult = InputBox(Localisation.Translator.Translate("Please enter the year to extrapolate to (based on 2010 base figures from WebTAG, October 2013)"), "", Now.Year.ToString())
            If Not Integer.TryParse(pResult, pYearInt) Then
                ' An empty reply, which is what InputBox returns on cancel, ends the handler; text
                ' that is not empty but fails to parse shows a message and asks again.
                If pResult = "" Then Exit Sub 'User cancelled
                MsgBox(Localisation.Translator.Translate("Invalid input. Please try again."), MsgBoxStyle.Exclamation)
                pYearInt = -1
            Else
                ' pResult still holds the full year after this, and it is what
                ' EmissionsModel.ForYear and the description use, not the offset.
                pYearInt -= 2010
                If pYearInt < 0 Or pYearInt > 25 Then MessageBox.Show(String.Format(Localisation.Translator.Translate("Projection to this year is not supported.  The year must be in the range 2010-2035."), vbNewLine),
                     "", MessageBoxButtons.OK, MessageBoxIcon.Exclamation)
            End If
        End While

        ' The event is logged before the check for a FuelParameters entry, so it is recorded even
        ' if nothing gets written.
        EventLogHelper.LogEvent(dataFile, Localisation.Translator.Translate("Generate extrapolated fuel parameters"), "", Framework.DataFileNS.EventLogging.EnumEventType.None)
        Dim pFuelParamTable As EmissionsModel = EmissionsModel.ForYear(CInt(pResult))
        ' Only the first FuelParameters entry is updated. With none, nothing is changed, as
        ' SetupDataGrid also allows that case.
        Dim pFuelParam As FuelParameters = System.Linq.Enumerable.FirstOrDefault(Of FuelParameters)(dataFileTransyt.TransytData.Network.NetworkOptions.FuelConsumption.FuelParameterss)
        If pFuelParam Is Nothing Then Exit Sub
        pFuelParam.Description.Value = String.Format(Localisation.Translator.Translate("Year {0} extrapolated from {1} base figures (WebTAG, October 2013)"), pResult, "2010")

        ' Only the classes that EmissionsModel provides are written, and the rest keep their
        ' values; CType throws if a selected class node does not implement IEquationCoefficients.
        For Each pFuelParamRow As VehicleClassCoefficients In pFuelParamTable.CoefficientsByClass.Values
            Dim pFuelParamNode As IEquationCoefficients = CType(DataModelUtilities.UtilDataModelXPathHelper.SelectNode(pFuelParam, VehicleClassConverter.FormatVehicleClass(pFuelParamRow.ClassName)), IEquationCoefficients)
            ' Each coefficient is passed to ScaleByPowerOfTen with its own fixed exponent before
            ' it is stored, so changing one exponent changes only the stored magnitude of that
            ' coefficient.
            pFuelParamNode.CoefficientA.Value = VehicleClassConverter.ScaleByPowerOfTen(pFuelParamRow.CoefficientA, -2)
            pFuelParamNode.CoefficientB.Value = VehicleClassConverter.ScaleByPowerOfTen(pFuelParamRow.CoefficientB, -4)
            pFuelParamNode.CoefficientC.Value = VehicleClassConverter.ScaleByPowerOfTen(pFuelParamRow.CoefficientC, -7)
            pFuelParamNode.CoefficientD.Value = VehicleClassConverter.ScaleByPowerOfTen(pFuelParamRow.CoefficientD, -8)
            pFuelParamNode.CoefficientE.Value = VehicleClassConverter.ScaleByPowerOfTen(pFuelParamRow.CoefficientE, -8)
            ' Every written class has its E coefficient mode set to Custom along with the new
            ' values.
            pFuelParamNode.ECoefficientMode.Value = ModeSetting.ModeType.Custom
        Next

        ' A single refresh is raised after every class has been written, rather than one for each
        ' value.
        dataFile.RaiseRefresh(True, Me)

    End Sub

    ''' <summary>
    ''' Always True for this form.
    ''' </summary>
    Public Overrides ReadOnly Property CanSyncDataOutline() As Boolean
        Get
            Return True
        End Get
    End Property


End Class
End Namespace
