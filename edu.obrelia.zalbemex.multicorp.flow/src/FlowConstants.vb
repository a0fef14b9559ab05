''' <summary>
''' Constants the flow models and flow-map boundaries share.
''' </summary>
Public Module FlowConstants
    ''' <summary>Standard gravitational acceleration, m/s².</summary>
    Public Const GRAVACCELERATION As Double = 9.81
    ''' <summary>Status code passed with flow-map messages meant for the status bar.</summary>
    Public Const MESSAGE_OUTPUT_STATUS_BAR_CODE As Integer = 0
End Module

''' <summary>
''' Values of NameList.VELOCITY_INPUT_TYPE, in the order of VELOCITY_INPUT_TYPE_OPTIONS.
''' </summary>
Public Enum VelTypes
    ''' <summary>Superficial oil and water velocities are the inputs.</summary>
    OIL_WATER_VEL = 0
    ''' <summary>Mixture velocity and water cut are the inputs.</summary>
    MIXTURE_VEL = 1
End Enum

''' <summary>
''' Flow maps of the three-phase wall-wetting model: the gas-liquid pattern map alone, or with
''' the phase wetting bound of water added.
''' </summary>
Public Enum FlowMapTypeThreePhase
    FLOW_PATTERN = 0
    PHASE_WETTING_BOUND_OF_WATER = 1
End Enum

''' <summary>
''' Status codes sent with the flow-map status messages while a phase wetting bound is computed.
''' </summary>
Public Enum FlowCalculationStause
    PHASE_WETTING_BOUND_CALCULATION = 0
    PHASE_WETTING_BOUND_CALCULATION_STOPPED = 1
End Enum
