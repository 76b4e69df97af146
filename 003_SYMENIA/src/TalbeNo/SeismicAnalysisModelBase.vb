' Declares the members a seismic analysis module exposes: project, analysis, soil, file and
' body-force control objects, 2D and 3D mesh data, and Boolean-returning functions that write
' inputs, validate data and run the analysis. It also declares serializable enumerations for
' element shape, motion units and type, integration method and project dimension.
Namespace TalbeNo

    'Interface for module abstraction.
    Public Interface ISeismicAnalysisModel


        Property DynamicProjectControls() As SeismicProjectControls
        Property DynamicAnalysisControls() As SeismicAnalysisControls
        Property DynamicSoilManager() As SeismicSoilManager
        Property DynamicFileManager() As SeismicFileManager
        Property DynamicBodyForce() As SeismicBodyForce

        Property SeismicMeshDataManager As SeismicMeshDataManager
        Property SeismicMeshDataManager3D As SeismicMeshDataManager3D

        Function WriteSeismicGeneralControls(officeModel As SYMENIA.Model.LanroRenModel) As Boolean
        Function WriteSeismicSoilModels(officeModel As SYMENIA.Model.LanroRenModel) As Boolean

        Function WriteSeismicBodyForce() As Boolean
        Function RunSeismicDataValidation() As Boolean
        Function RunSeismicAnalysis() As Boolean
        Function RunSeismicAnalysisWithTrace() As Boolean

        Property SeismicAnalysisModelControls As String

    End Interface


    <Serializable()> Public Enum BaseElemType
        Triangle_N3
        Triangle_N6
        Quad_N4
        Quad_N8
        Ted_N4
        Hex_N8
    End Enum


    ''' <summary>
    ''' The units span acceleration (g, Gal), force (kN), mass (kg) and pressure (kPa).
    ''' </summary>
    <Serializable()> Public Enum SeismicMotionUnits
        g
        Gal
        kN
        kg
        lb
        kPa
    End Enum


    <Serializable()> Public Enum SeismicMotionType
        BodyForce
        NodalForce
        BoundaryPressure
    End Enum


    ''' <summary>
    ''' Here Newmark is 0 and Wilson 1, whereas SEISMIC_ANALYSIS_METHOD gives NEWMARK 1 and WILSON
    ''' 2, so converting between the two by integer value shifts the method.
    ''' </summary>
    <Serializable()> Public Enum SeismicAnalysisMethod
        Newmark
        Wilson
    End Enum


    ''' <summary>
    ''' Seismic2D is 0 here but SEISMIC2D is 1 in SEISMIC_PROJECT_TYPE.
    ''' </summary>
    <Serializable()> Public Enum SeismicProjectType
        Seismic2D
        Seismic3D
    End Enum


End Namespace
