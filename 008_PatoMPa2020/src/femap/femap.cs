/*
 * COM interop enums mirror the FEMAP type library, so each member's number must match the
 * library's value, since it crosses the COM boundary as that number. The program uses FT_OUT_CASE
 * to ask the user for output sets, FCM_HIGHLIGHT for every message and FOT_STRESS to choose which
 * vectors to scale. It compares the Select return against 2, which is FE_CANCEL here.
 */
using System.Runtime.InteropServices;

namespace femap
{
    /// <summary>
    /// Values are assigned explicitly and are not in numeric order (FT_TABLE_DATA is 124 between 36
    /// and 39), so a member cannot be found by its position.
    /// </summary>
    [TypeLibType(4304)]
    [Guid("08f336b3-e668-11d4-9441-001083fff11c")]
    public enum zDataType
    {
        FT_POINT = 3,
        FT_CURVE = 4,
        FT_SURFACE = 5,
        FT_VOLUME = 6,
        FT_NODE = 7,
        FT_ELEM = 8,
        FT_CSYS = 9,
        FT_MATL = 10,
        FT_PROP = 11,
        FT_LOAD_DIR = 12,
        FT_SURF_LOAD = 13,
        FT_GEOM_LOAD = 14,
        FT_NTHERM_LOAD = 15,
        FT_ETHERM_LOAD = 16,
        FT_BC_DIR = 17,
        FT_BCO = 18,
        FT_BCO_GEOM = 19,
        FT_BEQ = 20,
        FT_TEXT = 21,
        FT_VIEW = 22,
        FT_GROUP = 24,
        FT_VAR = 27,
        FT_OUT_CASE = 28,
        FT_OUT_DIR = 29,
        FT_OUT_DATA = 30,
        FT_REPORT = 31,
        FT_BOUNDARY = 32,
        FT_LAYER = 33,
        FT_MATL_TABLE = 34,
        FT_FUNCTION_DIR = 35,
        FT_FUNCTION_TABLE = 36,
        FT_TABLE_DATA = 124,
        FT_SOLID = 39,
        FT_SOLID_VOLUME = 53,
        FT_DESIGN_OPT = 45,
        FT_LOAD_DEFINITION = 46,
        FT_BC_DEFINITION = 80,
        FT_CONTACT = 58,
        FT_MODEL_NOTES = 54,
        FT_AMGR_DIR = 60,
        FT_REFERENCE = 68,
        FT_TMG_BCO = 127,
        FT_TMG_CONTROL = 128,
        FT_TMG_INTEGER = 129,
        FT_TMG_REAL = 130,
        FT_TMG_OPTION = 131,
        FT_CONNECTION = 71,
        FT_CONNECTION_PROP = 72,
        FT_LAYUP = 81,
        FT_LAYUP_PLY = 82,
        FT_LAYUP_GLOBALPLY = 83,
        FT_BOLT_PRELOAD = 84,
        FT_DATA_SURF = 69,
        FT_AERO_PANEL = 95,
        FT_AERO_PROP = 96,
        FT_AERO_SPLINE = 98,
        FT_AERO_SURF = 99,
        FT_FREEBODY = 102,
        FT_RES_ATTACH = 103,
        FT_CHART = 106,
        FT_CHART_SERIES = 107,
        FT_ANALYSIS_STUDY = 113,
        FT_VECTOR = 132,
        FT_PLANE = 133,
        FT_DISCRETE_VALUE_DIR = 134,
        FT_DISCRETE_VALUE = 135,
        FT_MESH_POINT = 137,
        FT_MESH_POINT_DEFINITION = 136,
        FT_OPT_REL = 138,
        FT_OPT_RESP = 140,
        FT_OPT_MANCON = 146,
        FT_FREQUENCY = 88,
        FT_AMGR_CASE = 61,
        FT_MONITOR_POINT = 149,
        FT_MATRIX_INPUT = 150
    }

    [TypeLibType(4304)]
    [Guid("08f336b3-e668-11d4-9441-001083fff11c")]
    public enum zMessageColor
    {
        /// <summary>
        /// No explicit values are given, so the members run 0 to 4 in declaration order, and
        /// FCM_HIGHLIGHT is 1.
        /// </summary>
        FCM_NORMAL,
        FCM_HIGHLIGHT,
        FCM_WARNING,
        FCM_ERROR,
        FCM_COMMAND
    }

    [TypeLibType(4304)]
    [Guid("08f336b3-e668-11d4-9441-001083fff11c")]
    public enum zOutputType
    {
        /// <summary>
        /// Implicit numbering from 0 makes FOT_STRESS equal 4; reordering the members would change
        /// what the stress check matches.
        /// </summary>
        FOT_ANY,
        FOT_DISP,
        FOT_ACCEL,
        FOT_FORCE,
        FOT_STRESS,
        FOT_STRAIN,
        FOT_TEMP
    }

    [TypeLibType(4304)]
    [Guid("08f336b3-e668-11d4-9441-001083fff11c")]
    public enum zReturnCode
    {
        /// <summary>
        /// FE_OK is -1 and FE_FAIL follows as 0. FE_CANCEL is pinned to 2, so no member has the
        /// value 1, and the members after it count up from 3.
        /// </summary>
        FE_OK = -1,
        FE_FAIL,
        FE_CANCEL = 2,
        FE_INVALID,
        FE_NOT_EXIST,
        FE_SECURITY,
        FE_NOT_AVAILABLE,
        FE_TOO_SMALL,
        FE_BAD_TYPE,
        FE_BAD_DATA,
        FE_NO_MEMORY,
        FE_NEGATIVE_MASS_VOLUME,
        FE_INVALID_DEVELOPER,
        FE_NO_VALID_GRAPHICS_WINDOW,
        FE_NO_VALID_GRAPHIC_VIEW,
        FE_FILE_OPEN_FAILED,
        FE_NO_FILENAME,
        FE_FILE_WRITE_FAILED
    }
}
