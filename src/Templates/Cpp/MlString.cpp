// Added by Multi-Language (MFC): see MlString.h. Multi-Language keeps the SupportedCultures and
// RootNamespace lines at the end of the first namespace block up to date.
#include "stdafx.h"

namespace MultiLang
{
  CString ml_string ( int StringID, LPCTSTR Text )
  {
    CString Translated ;
    if ( Translated.LoadString ( StringID ) && !Translated.IsEmpty ( ) )
      return Translated ;
    return CString ( Text ) ;
  }

}

namespace MultiLang
{
  int SupportedCulturesCount ( )
  {
    return sizeof ( SupportedCultures ) / sizeof ( SupportedCultures[0] ) ;
  }
}
