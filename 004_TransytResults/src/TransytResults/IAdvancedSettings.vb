Imports Core

Namespace TransytResults

    ''' <summary>
    ''' Advanced flow settings of a link (its detectors). Not BendContracts.IAdvancedSettings, which
    ''' holds a signal controller's manipulation mode.
    ''' </summary>
    Public Interface IAdvancedSettings
        Inherits IModelObject

    End Interface

End Namespace
