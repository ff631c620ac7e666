' Friend enumerations, visible only inside this assembly, for controller codes, choices, toggles,
' selection modes, ranks, report flags, enabled state and error codes. All except ControllerCode
' use UInteger as the underlying type.
Imports Framework.DataModel.Types

Namespace ControllerEnums

    ''' <summary>
    ''' The Integer base allows Undefined = -1, but a new or zeroed ControllerCode is Zero, not
    ''' Undefined.
    ''' </summary>
    Friend Enum ControllerCode
        Undefined = -1
        Zero = 0
        One = 1
        Two = 2
        Three = 3
        Four = 4
        Five = 5
    End Enum

    ''' <summary>
    ''' Members start at 1, so the default value 0 matches no member.
    ''' </summary>
    Friend Enum OptionChoice As UInteger
        First = 1UI
        Second = 2UI
        Third = 3UI
        Fourth = 4UI
    End Enum

    Friend Enum ToggleState As UInteger
        Off = 0UI
        [On] = 1UI
    End Enum

    ''' <summary>
    ''' As with OptionChoice, the first member is 1, so 0 has no name.
    ''' </summary>
    Friend Enum SelectionMode2 As UInteger
        Alpha = 1UI
        Beta = 2UI
        Gamma = 3UI
        Delta = 4UI
        Epsilon = 5UI
    End Enum

    Friend Enum LevelRank As UInteger
        Lowest = 0UI
        Low = 1UI
        Medium = 2UI
        High = 3UI
        Highest = 4UI
    End Enum

    ''' <summary>
    ''' Flag members combine with Or, for example Summary Or Graphs Or Warnings = 1 + 4 + 16 = 21,
    ''' and no member has the value 8.
    ''' </summary>
    <Flags()> _
    Friend Enum ReportFlags As UInteger
        Summary = 1UI
        Details = 2UI
        Graphs = 4UI
        Warnings = 16UI
        Errors = 32UI
        Timing = 64UI
        Flows = 128UI
        Delays = 256UI
        Queues = 512UI
        Fuel = 1024UI
        Journeys = 2048UI
        Flare = 4096UI
        Advanced = 8192UI
    End Enum

    Friend Enum EnabledState As UInteger
        Disabled = 0UI
        Enabled = 1UI
    End Enum

    ''' <summary>
    ''' Values above Integer.MaxValue (2147483647), such as InvalidArgument, need the UInteger base,
    ''' and NoError is the default 0.
    ''' </summary>
    Friend Enum ErrorCode As UInteger
        NoError = 0UI
        InvalidArgument = 2148204545UI
        NotInitialised = 2148204546UI
        Timeout = 2148204547UI
        Busy = 2148204548UI
        ResourceLocked = 2148204800UI
        FileNotFound = 2148204817UI
        AccessDenied = 2148098064UI
        Unsupported = 2148204801UI
        Unknown = 134262800UI
    End Enum

End Namespace
