<?xml version="1.0"?>
<!-- The tree of the TTTreeView control (its XSLPath): a root opens and closes, and a click on a root
     or a node selects it (fnTreeSelect). -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:output method="html" />
  <xsl:template match="/tree">
    <div class="TreeView"><xsl:apply-templates select="root|node" /></div>
  </xsl:template>
  <xsl:template match="root">
    <details id="TV_{rootId}" style="margin-left: 12px">
      <summary><a href="#" data-id="{rootId}" data-caption="{rootCaption}" data-value="{rootValue}" onclick="return fnTreeSelect(this)"><xsl:value-of select="rootCaption" /></a></summary>
      <xsl:apply-templates select="root|node" />
    </details>
  </xsl:template>
  <xsl:template match="node">
    <div style="margin-left: 24px"><a href="#" data-id="{nodeId}" data-caption="{nodeCaption}" data-value="{nodeValue}" onclick="return fnTreeSelect(this)"><xsl:value-of select="nodeCaption" /></a></div>
  </xsl:template>
</xsl:stylesheet>
