// Added by Multi-Language (C++/CLI): see MlString.h.
#include "stdafx.h"

using namespace System;
using namespace System::Globalization;
using namespace System::Resources;

namespace MultiLang
{
  String^ ml::ml_string ( int StringID, String^ Text )
  {
    try
    {
      if ( mResources == nullptr )
        mResources = gcnew ResourceManager ( String::Concat ( RootNamespace, ".MultiLang" ), ml::typeid->Assembly ) ; //MLHIDE
      String^ Translated = mResources->GetString ( String::Concat ( "_", StringID.ToString ( CultureInfo::InvariantCulture ) ) ) ; //MLHIDE
      if ( !String::IsNullOrEmpty ( Translated ) )
        return Translated ;
    }
    catch ( MissingManifestResourceException^ )
    {
      // MultiLang.resx is not in the project yet.
    }
    return Text ;
  }
}
