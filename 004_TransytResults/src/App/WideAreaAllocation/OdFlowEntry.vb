Namespace App.WideAreaAllocation
    ''' <summary>
    ''' This represents the flows between two sections in a wide-area model run.
    ''' </summary>
    Public Class OdFlowEntry
#Region "Property Variables"
        ''' <summary>
        ''' These fields are set only in the constructor and exposed read-only, so an entry's origin
        ''' and destination cannot change after it is keyed in an OdFlowSet.
        ''' </summary>
        Private mOrigin As WideAreaLocation
        Private mDestination As WideAreaLocation
        Private mFlows As FlowAllocation.Paths.FlowSet
#End Region

#Region "Constructors"
        ''' <summary>
        ''' Creates a flow link-to-link flow combination, based on origin, destination and flow values.
        ''' </summary>
        ''' <param name="originIn">The origin.</param>
        ''' <param name="destinationIn">The destination.</param>
        ''' <param name="flowsIn">The flows.</param>
        Public Sub New(ByVal originIn As WideAreaLocation, ByVal destinationIn As WideAreaLocation, ByVal flowsIn As FlowAllocation.Paths.FlowSet)

            ' All three arguments are required. A Nothing argument throws ArgumentNullException
            ' naming that parameter, so Origin, Destination and Flows are never Nothing once
            ' constructed.
            If originIn Is Nothing Then
                Throw New ArgumentNullException("originIn")
            Else
                mOrigin = originIn
            End If

            If destinationIn Is Nothing Then
                Throw New ArgumentNullException("destinationIn")
            Else
                mDestination = destinationIn
            End If

            If flowsIn Is Nothing Then
                Throw New ArgumentNullException("flowsIn")
            Else
                mFlows = flowsIn
            End If
        End Sub
#End Region

#Region "Public Properties"
        ''' <summary>
        ''' The start of this link-to-link movement.
        ''' </summary>
        Public ReadOnly Property Origin As WideAreaLocation
            Get
                Return mOrigin
            End Get
        End Property

        ''' <summary>
        ''' The end of this link-to-link movement.
        ''' </summary>
        Public ReadOnly Property Destination As WideAreaLocation
            Get
                Return mDestination
            End Get
        End Property

        ''' <summary>
        ''' A collection of link flows by vehicle type.
        ''' </summary>
        ''' <value>
        ''' The flows.
        ''' </value>
        Public ReadOnly Property Flows As FlowAllocation.Paths.FlowSet
            Get
                Return mFlows
            End Get
        End Property
#End Region

    End Class
End Namespace
