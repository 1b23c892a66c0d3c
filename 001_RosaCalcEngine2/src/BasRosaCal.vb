' Holds program-wide constants and shared state: Short codes that tag stream connection points by
' hundreds (1xx system outputs, 2xx stage, 3xx convergence, 4xx divergence, 5xx recirculation),
' error codes 0 to 10, and public module-level globals that any code in the project can read or
' change between calls.
Option Strict On
Option Explicit On


Module BasRosaCal

    ''' <summary>
    ''' Codes of one connection type share a hundreds digit, so stage feed, permeate and concentrate
    ''' are 200, 201 and 202; convergence has two feeds, 300 and 301, before its output 302.
    ''' </summary>
    Public Const SYSTEM_PERMEATE_OUTPUT As Short = 101
    Public Const SYSTEM_CONCENTRATE_OUTPUT As Short = 102
    Public Const STAGE_FEED As Short = 200
    Public Const CONVERGENCE_FEED1 As Short = 300
    Public Const CONVERGENCE_FEED2 As Short = 301
    Public Const DIVERGENCE_FEED As Short = 400
    Public Const RECIRCULATION_FEED As Short = 500
    Public Const STAGE_PERMEATE_OUTPUT As Short = 201
    Public Const STAGE_CONCENTRATE_OUTPUT As Short = 202
    Public Const CONVERGENCE_OUTPUT As Short = 302
    Public Const DIVERGENCE_OUTPUT1 As Short = 401
    ''' <summary>
    ''' ERRORCODE_NONE is 0 and each failure code runs from 1 to 10, so any nonzero value marks an
    ''' error.
    ''' </summary>
    Public Const ERRORCODE_NONE As Short = 0
    Public Const ERRORCODE_TOO_MANY_SYSTEM_ITERATIONS As Short = 1
    Public Const ERRORCODE_NO_FEED_STREAM As Short = 2
    Public Const ERRORCODE_NO_PERMEATE_STREAM As Short = 3
    Public Const ERRORCODE_NO_CONCENTRATE_STREAM As Short = 4
    Public Const ERRORCODE_NEGATIVE_REYNOLDS_NUMBER As Short = 5
    Public Const ERRORCODE_NEGATIVE_SCHMIDT_NUMBER As Short = 6
    Public Const ERRORCODE_TOO_MANY_ELEMENT_ITERATIONS As Short = 7
    Public Const ERRORCODE_PERMEATE_STREAM_FLOW_IS_TOO_HIGH As Short = 8
    Public Const ERRORCODE_PERMEATE_STREAM_FLOW_IS_TOO_LOW As Short = 9
    Public Const ERRORCODE_INSUFFICIENT_FLOW_THROUGH_DIVERGENCE As Short = 10

    ''' <summary>
    ''' These globals hold one value for the whole program at a time and stay Nothing, False or 0
    ''' until assigned.
    ''' </summary>
    Public SysSoluteList As colComponents
    Public bPermeateSplit As Boolean
    Public dP2FeedOverride As Double
    Public bSplitOverride As Boolean
    Public nElementWhichSplitOccurs As Short
    Public dElementSplitPercent As Double
    Public dOriginalPathLength As Double
    Public dOriginalEffSurfaceArea As Double
    Public bModifyP1S1 As Boolean
    Public bModifyP1S2 As Boolean
    Public dCurrentP1S1PermFlow As Double

    Public bUse61Constants As Boolean
    Public bUse70Constants As Boolean
    Public bUseCustomConstants As Boolean
    Public gdKip As Double
    Public gdMao As Double
    Public gdMTH As Double
    Public gdMTL As Double
    Public dHysteresisMaxTemp As Double
    Public bHysteresisON As Boolean
    Public nRunNumber As Short
    Public sCurrentStage As String
    Public nCurrentElement As Integer
    Public nCurrentIteration As Integer
    Public colAvals As Collection
    Public LogFile As Short
    Public sStartPath As String

    Public EH As clsErrors

    Public bDesignHosed As Boolean      'indicates that the design configuration is impossible.
    Public bReadOnly As Boolean

    Public lElementCnt As Long
    Public lMembraneCnt As Long
    Public lStageCnt As Long
End Module
