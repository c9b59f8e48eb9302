// Added by Multi-Language (C++/CLI): lets the user choose the language of the program's user
// interface from the languages of SupportedCultures and remembers the choice for the next start.
// Multi-Language puts this class into the project's root namespace.
#pragma once

namespace MultiLang
{
  public ref class SelectLanguage : public System::Windows::Forms::Form
  {
  public:
    SelectLanguage ( ) ;
    void LoadSettingsAndShow ( ) ;

  private:
    static array<System::String^>^ SupportedCultures = { } ;
    static void ApplyCulture ( System::Globalization::CultureInfo^ Culture ) ;
    static System::String^ SettingsFile ( ) ;
    System::Windows::Forms::ListBox^ lstLanguages ;
    System::Windows::Forms::Button^ btOK ;
    System::Windows::Forms::Button^ btCancel ;
  };
}
