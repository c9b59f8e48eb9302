// Added by Multi-Language (MFC): see SelectLanguage.h.
#include "stdafx.h"
#include "resource.h"
#include "SelectLanguage.h"

CSelectLanguage::CSelectLanguage ( CWnd* pParent ) : CDialog ( IDD_SELECTLANGUAGE, pParent )
{
}

// Loads the satellite DLL (<program>.<culture>.dll beside the program) of the language chosen last
// time, then shows the dialog; OK remembers the selected language and loads its satellite DLL.
void CSelectLanguage::LoadSettingsAndShow ( )
{
  m_Chosen = AfxGetApp ( )->GetProfileString ( _T("MultiLang"), _T("Culture"), _T("") ) ; //MLHIDE
  if ( DoModal ( ) == IDOK )
    AfxGetApp ( )->WriteProfileString ( _T("MultiLang"), _T("Culture"), m_Chosen ) ; //MLHIDE
  if ( !m_Chosen.IsEmpty ( ) )
  {
    TCHAR Module[MAX_PATH] ;
    ::GetModuleFileName ( NULL, Module, MAX_PATH ) ;
    CString Satellite ( Module ) ;
    Satellite = Satellite.Left ( Satellite.ReverseFind ( _T('.') ) ) + _T(".") + m_Chosen + _T(".dll") ; //MLHIDE
    HINSTANCE hSatellite = ::LoadLibraryEx ( Satellite, NULL, LOAD_LIBRARY_AS_DATAFILE ) ;
    if ( hSatellite != NULL )
      AfxSetResourceHandle ( hSatellite ) ;
  }
}

BOOL CSelectLanguage::OnInitDialog ( )
{
  CDialog::OnInitDialog ( ) ;
  CListBox* List = ( CListBox* ) GetDlgItem ( IDC_LANGUAGES ) ;
  for ( int i = 0 ; i < MultiLang::SupportedCulturesCount ( ) ; i++ )
  {
    int Index = List->AddString ( MultiLang::SupportedCultures[i] ) ;
    if ( m_Chosen == MultiLang::SupportedCultures[i] )
      List->SetCurSel ( Index ) ;
  }
  if ( List->GetCurSel ( ) == LB_ERR && List->GetCount ( ) > 0 )
    List->SetCurSel ( 0 ) ;
  return TRUE ;
}

void CSelectLanguage::OnOK ( )
{
  CListBox* List = ( CListBox* ) GetDlgItem ( IDC_LANGUAGES ) ;
  if ( List->GetCurSel ( ) != LB_ERR )
    List->GetText ( List->GetCurSel ( ), m_Chosen ) ;
  CDialog::OnOK ( ) ;
}
