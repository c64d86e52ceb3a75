/*
 * Holds a named figure with an ordered list of command strings. Commands are kept in the order
 * they are added. getCommands returns a new array each call, so changing the returned array does
 * not alter the stored list.
 */
using System;
using System.Collections;
using System.Collections.Generic;

class FigureDef
{
    private string
      m_sName;       // figure name     

    private ArrayList
      m_sCmds;       // commands

    public FigureDef()
    {
        m_sName = "";
        m_sCmds = new ArrayList();
    }

    public void setName(string sName)
    {
        m_sName = sName;
    }

    public string getName()
    {
        return m_sName;
    }

    public string pName
    {
        get { return getName(); }
        set { setName(value); }
    }

    public void addCommand(string sCmd)
    {
        m_sCmds.Add(sCmd);
    }

    public string[] getCommands()
    {
        string[] sCmds = new string[m_sCmds.Count];
        m_sCmds.CopyTo(sCmds);

        return sCmds;
    }
}
