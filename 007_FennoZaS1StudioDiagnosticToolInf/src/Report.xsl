<?xml version="1.0" encoding="utf-8"?>
<!-- Shows the maintenance report (Report.xml) as one table per information group. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:template match="/Report">
    <html>
      <head><title><xsl:value-of select="@ReportTitle" /></title></head>
      <body>
        <h1><xsl:value-of select="@ReportTitle" /></h1>
        <p><xsl:value-of select="@ReportDate" /></p>
        <xsl:for-each select="InfoGroup">
          <h2><xsl:value-of select="GroupName" /></h2>
          <table border="1">
            <xsl:for-each select="Element">
              <tr>
                <td><xsl:value-of select="Name" /></td>
                <td><xsl:value-of select="Value" /></td>
              </tr>
            </xsl:for-each>
          </table>
        </xsl:for-each>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
