<?xml version="1.0" encoding="utf-8"?>
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:template match="/SDF">
    <PLATFORMS>
      <xsl:for-each select="Platform">
        <PLATFORM Name="{@Name}" Default="{@Default}" Directory="{@Directory}">
          <PROJECTS>
            <xsl:for-each select="Project">
              <PROJECT Name="{@Name}" Default="{@Default}" Directory="{@Directory}"/>
            </xsl:for-each>
          </PROJECTS>
        </PLATFORM>
      </xsl:for-each>
      [#SMARTPHONE_CONFIG!]
    </PLATFORMS>
  </xsl:template>
</xsl:stylesheet>
