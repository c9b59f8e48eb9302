// Added by Multi-Language (MFC): the dialog IDD_SELECTLANGUAGE (merged into the project's .rc file
// from SelectLanguage.ini) lets the user choose the language of the program's user interface from
// the languages of SupportedCultures. The choice is kept in the program's profile; the satellite
// DLL of that language is loaded at the next call of LoadSettingsAndShow.
#pragma once

class CSelectLanguage : public CDialog
{
public:
  CSelectLanguage ( CWnd* pParent = NULL ) ;
  void LoadSettingsAndShow ( ) ;

protected:
  virtual BOOL OnInitDialog ( ) ;
  virtual void OnOK ( ) ;
  CString m_Chosen ;
};
