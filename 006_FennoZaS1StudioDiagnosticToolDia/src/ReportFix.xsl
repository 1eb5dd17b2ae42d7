<?xml version="1.0" encoding="utf-8"?>
<!-- Shows the fix report (ReportFix.xml) as a table of the issues, their status and message. -->
<xsl:stylesheet version="1.0" xmlns:xsl="http://www.w3.org/1999/XSL/Transform">
  <xsl:template match="/Report">
    <html>
      <head><title><xsl:value-of select="@ReportTitle" /></title></head>
      <body>
        <h1><xsl:value-of select="@ReportTitle" /></h1>
        <p><xsl:value-of select="@ReportDate" /></p>
        <table border="1">
          <tr><th>Issue</th><th>Status</th><th>Message</th></tr>
          <xsl:for-each select="Issue">
            <tr>
              <td><xsl:value-of select="IssueName" /></td>
              <td><xsl:value-of select="CheckStatus" /></td>
              <td><xsl:value-of select="Message" /></td>
            </tr>
          </xsl:for-each>
        </table>
      </body>
    </html>
  </xsl:template>
</xsl:stylesheet>
