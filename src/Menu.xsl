<?xml version="1.0"?>
<!-- The menu tree of a module (UI_MainPage's Xml1): groups, each with its screens as links. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" omit-xml-declaration="yes" />
  <xsl:template match="/menubar">
    <ul id="menu">
      <xsl:for-each select="menu">
        <li>
          <xsl:value-of select="MnuName" />
          <ul>
            <xsl:for-each select="item">
              <li><a href="{ProgramName}?ACR={AccessRights}&amp;MID={MnuID}&amp;SCR={ScreenID}&amp;MPT={MenuPath}&amp;CHILD={IsChild}"><xsl:value-of select="MnuName" /></a></li>
            </xsl:for-each>
          </ul>
        </li>
      </xsl:for-each>
    </ul>
  </xsl:template>
</xsl:stylesheet>
