// Added by Multi-Language (C++/CLI): see SelectLanguage.h.
#include "stdafx.h"
#include "SelectLanguage.h"

#if 1
// Multi-Language sets the condition above: 1 when the project does not reference MLRuntime (the
// choice becomes the UI culture of the program's threads), 0 when it does (MLRuntime switches the
// language and tells the open forms through its LanguageChanged event).
#define SET_CULTURE_HERE
#endif

using namespace System;
using namespace System::Globalization;
using namespace System::IO;
using namespace System::Threading;
using namespace System::Windows::Forms;

namespace MultiLang
{
  SelectLanguage::SelectLanguage ( )
  {
    Text = "Select Language" ;
    FormBorderStyle = System::Windows::Forms::FormBorderStyle::FixedDialog ;
    ClientSize = Drawing::Size ( 284, 217 ) ;
    lstLanguages = gcnew ListBox ( ) ;
    lstLanguages->SetBounds ( 12, 12, 260, 160 ) ;
    btOK = gcnew Button ( ) ;
    btOK->Text = "OK" ;
    btOK->DialogResult = System::Windows::Forms::DialogResult::OK ;
    btOK->SetBounds ( 116, 182, 75, 23 ) ;
    btCancel = gcnew Button ( ) ;
    btCancel->Text = "Cancel" ;
    btCancel->DialogResult = System::Windows::Forms::DialogResult::Cancel ;
    btCancel->SetBounds ( 197, 182, 75, 23 ) ;
    AcceptButton = btOK ;
    CancelButton = btCancel ;
    Controls->Add ( lstLanguages ) ;
    Controls->Add ( btOK ) ;
    Controls->Add ( btCancel ) ;
  }

  String^ SelectLanguage::SettingsFile ( )
  {
    return Path::Combine ( Path::Combine ( Environment::GetFolderPath ( Environment::SpecialFolder::ApplicationData ), Application::ProductName ), "SelectLanguage.txt" ) ; //MLHIDE
  }

  // Applies the language chosen last time, then shows the dialog with that language selected. OK
  // applies and remembers the selected language; Cancel keeps the current one.
  void SelectLanguage::LoadSettingsAndShow ( )
  {
    String^ Saved = File::Exists ( SettingsFile ( ) ) ? File::ReadAllText ( SettingsFile ( ) )->Trim ( ) : nullptr ;
    if ( !String::IsNullOrEmpty ( Saved ) && Array::IndexOf ( SupportedCultures, Saved ) >= 0 )
      ApplyCulture ( gcnew CultureInfo ( Saved ) ) ;
    for each ( String^ Name in SupportedCultures )
    {
      int Index = lstLanguages->Items->Add ( Name ) ;
      if ( Name == Thread::CurrentThread->CurrentUICulture->Name )
        lstLanguages->SelectedIndex = Index ;
    }
    if ( lstLanguages->SelectedIndex < 0 && lstLanguages->Items->Count > 0 )
      lstLanguages->SelectedIndex = 0 ;
    if ( ShowDialog ( ) == System::Windows::Forms::DialogResult::OK && lstLanguages->SelectedItem != nullptr )
    {
      String^ Chosen = safe_cast<String^> ( lstLanguages->SelectedItem ) ;
      ApplyCulture ( gcnew CultureInfo ( Chosen ) ) ;
      Directory::CreateDirectory ( Path::GetDirectoryName ( SettingsFile ( ) ) ) ;
      File::WriteAllText ( SettingsFile ( ), Chosen ) ;
    }
  }

  void SelectLanguage::ApplyCulture ( CultureInfo^ Culture )
  {
#ifdef SET_CULTURE_HERE
    Thread::CurrentThread->CurrentUICulture = Culture ;
    CultureInfo::DefaultThreadCurrentUICulture = Culture ;
#else
    MLRuntime::MLRuntime::SetUiCulture ( Culture ) ;
#endif
  }
}
