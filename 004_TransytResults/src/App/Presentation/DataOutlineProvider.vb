' Decides where each model object sits in the data outline by testing its runtime type against a
' fixed list of TRANSYT model types, using an override of the shared outline-provider base class.
Namespace App.Presentation
Friend Class DataOutlineProvider
    Inherits App.Base.DataOutlineProviderBase

    ''' <summary>
    ''' Only these seven model types appear, all at top level. Every other type gets None.
    ''' Subclasses of a listed type also match, because TypeOf accepts derived types.
    ''' </summary>
    Public Overrides Function GetOutlineLevel(ByVal currentFile As Framework.DataFileNS.DataFile, ByVal dataItem As Core.IModelObject) As FrameworkGui.Forms.frmDataOutline.OutlineLevel
        ' The checks run in order and the first match returns, but every listed branch yields
        ' TopLevel, so reordering them cannot change the result.
        If TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.Network Then
            Return FrameworkGui.Forms.frmDataOutline.OutlineLevel.TopLevel
        ElseIf TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.Arm Then
            Return FrameworkGui.Forms.frmDataOutline.OutlineLevel.TopLevel
        ElseIf TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.Link Then
            Return FrameworkGui.Forms.frmDataOutline.OutlineLevel.TopLevel
        ElseIf TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.ControllerStream Then
            Return FrameworkGui.Forms.frmDataOutline.OutlineLevel.TopLevel
        ElseIf TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.Roundabout Then
            Return FrameworkGui.Forms.frmDataOutline.OutlineLevel.TopLevel
        ElseIf TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.TJunction Then
            Return FrameworkGui.Forms.frmDataOutline.OutlineLevel.TopLevel
        ElseIf TypeOf dataItem Is TRANSYTDataModel.TRANSYTData.ODMatrix Then
            Return FrameworkGui.Forms.frmDataOutline.OutlineLevel.TopLevel
        Else
            ' A Nothing dataItem also ends here, because TypeOf on Nothing is False for every
            ' type, so it gets None and never throws.
            Return FrameworkGui.Forms.frmDataOutline.OutlineLevel.None
        End If
    End Function

End Class
End Namespace
