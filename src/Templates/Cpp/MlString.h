// Added by Multi-Language (MFC). ML_STRING(StringID, Text) returns the string StringID of the
// string table in the current resource module (the satellite DLL of the chosen language), else Text.
#pragma once

namespace MultiLang
{
  CString ml_string ( int StringID, LPCTSTR Text ) ;
  // The languages of SupportedCultures in MlString.cpp, and their number.
  extern const TCHAR* SupportedCultures[] ;
  int SupportedCulturesCount ( ) ;
}

#define ML_STRING(StringID, Text) MultiLang::ml_string ( StringID, Text )
