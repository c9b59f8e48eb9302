//{{NO_DEPENDENCIES}}
// Microsoft Visual C++ generated include file.
// Used by Native.rc
//
#define IDD_ABOUT                       101
#define IDR_MAINMENU                    102
#define IDS_APP_TITLE                   103
#define IDS_HELLO                       104
#define IDM_EXIT                        32771
#define IDC_STATIC                      -1

// Next default values for new objects
//
#ifdef APSTUDIO_INVOKED
#ifndef APSTUDIO_READONLY_SYMBOLS
#define _APS_NEXT_RESOURCE_VALUE        105
#define _APS_NEXT_COMMAND_VALUE         32772
#define _APS_NEXT_CONTROL_VALUE         1000
#define _APS_NEXT_SYMED_VALUE           110
#endif
#endif
