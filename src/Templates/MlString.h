// Added by Multi-Language (C++/CLI). ML_STRING(StringID, Text) returns the text of StringID in the
// current UI language: the resource "_StringID" of MultiLang.resx and its translations
// MultiLang.[culture].resx in this project, else Text. Multi-Language keeps the SupportedCultures and
// RootNamespace lines at the end of the class ml up to date.
#pragma once

namespace MultiLang
{
  public ref class ml
  {
  public: static System::String^ ml_string ( int StringID, System::String^ Text ) ;
  private: static System::Resources::ResourceManager^ mResources ;
  };
}

#define ML_STRING(StringID, Text) MultiLang::ml::ml_string ( StringID, Text )
