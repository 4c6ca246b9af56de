Imports System.Xml.XPath

Namespace Configuration
    ''' <summary>
    ''' Similar to the .net settings store but independent of the Visual Studio Designer, 
    ''' it also allows a set of default values to be specified, and a key section.  
    ''' The other main benefit is an initial configuration can be loaded into the system 
    ''' registry by msiexec.  
    ''' </summary>
    Public Interface IPersistableSettings
        ''' <summary>
        ''' Reads a specialized configuration xml file to populate the settings
        ''' object.  
        ''' </summary>
        ''' <remarks>
        ''' A uniform configuration file structure is used for all classes
        ''' that implement the IPersistableSettings interface, so it does not 
        ''' change for individual classes.  
        ''' <code>
        ''' <![CDATA[
        '''   <?xml version="1.0" encoding="utf-8"?>
        '''   <configuration>
        '''     <settings>
        '''       <setting name="keyvalue" serializeAs="String">
        '''         <value>x</value>
        '''       </setting>
        '''     </settings>
        '''     <defaults>
        '''       <default name="default_datafilepath">Data</default>
        '''       <default name="default_datafilename">log.xml</default>
        '''     </defaults>
        '''   </configuration>
        ''' ]]>
        ''' </code>
        ''' <para>
        ''' The values in defaults are entries that can be used to substitute 
        ''' values in the settings content.  
        ''' </para>
        ''' <para>
        ''' The substitutions should be quite clear:  
        ''' </para>
        ''' <code>
        '''   '$(default_datafilepath)/$(default_datafilename)' 
        ''' </code>
        ''' <para>
        ''' The format is chosen to be human-readable, but is not yet officially 
        ''' validated.  It will be valid against this schema, but not intended to be 
        ''' machine-processable.  
        ''' </para>
        ''' <![CDATA[
        '''  <?xml version="1.0" encoding="utf-16"?>
        '''    <xsd:schema 
        '''      xmlns="http://tempuri.org/settings.xsd" 
        '''      elementFormDefault="qualified" 
        '''      xmlns:xsd="http://www.w3.org/2001/XMLSchema" 
        '''      targetNamespace="http://tempuri.org/finalsettings.xsd">
        '''      <xsd:element name="settings">
        '''        <xsd:complexType>
        '''          <xsd:sequence minOccurs="0" maxOccurs="unbounded">
        '''            <xsd:element name="setting">
        '''              <xsd:complexType>
        '''                <xsd:sequence minOccurs="0" maxOccurs="1">
        '''                  <xsd:element name="value" type="xsd:string"/>
        '''                </xsd:sequence>
        '''                <xsd:attribute name="name" type="AttributeNCName" use="required"/>
        '''                <xsd:attribute name="serializeAs" type="SerializeAs" use="required"/>
        '''              </xsd:complexType>
        '''            </xsd:element>
        '''          </xsd:sequence>
        '''        </xsd:complexType>
        '''      </xsd:element>
        '''      <xsd:element name="defaults">
        '''        <xsd:complexType>
        '''          <xsd:sequence minOccurs="0" maxOccurs="unbounded">
        '''            <xsd:element name="default">
        '''              <xsd:complexType>
        '''                <xsd:simpleContent>
        '''                  <xsd:extension base="xsd:string">
        '''                    <xsd:attribute name="name" type="AttributeNCName" use="required" />
        '''                  </xsd:extension>
        '''                </xsd:simpleContent>
        '''              </xsd:complexType>
        '''            </xsd:element>
        '''          </xsd:sequence>
        '''        </xsd:complexType>
        '''      </xsd:element>
        '''      <xsd:simpleType name="AttributeNCName">
        '''        <xsd:restriction base="xsd:string"/>
        '''      </xsd:simpleType>
        '''      <xsd:simpleType name="SerializeAs">
        '''        <xsd:restriction base="xsd:string"/>
        '''      </xsd:simpleType>
        '''    </xsd:schema>
        '''  ]]>
        ''' </remarks>
        ''' <param name="nav">Specifically this should be a XmlDocument.CreateNavigator of a XPath query of a XMLDocument</param>
        Sub Load(ByVal nav As XPathNavigator)
        Sub Persist(ByVal nav As XPathNavigator)
    End Interface
End Namespace
