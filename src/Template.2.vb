Module Template
    ''' <summary>
    ''' Fields declared without As are Object. Text between @ markers is filled per product. Name
    ''' and category sit in CDATA, so they must not contain "]]&gt;".
    ''' </summary>
    Public DEFAULT_PRODUCT_NODE = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"

    Public DEFAULT_PRODUCT_NODE_WITH_SIDEDISHES = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
<sidedishesinfo>
@sidedishes
</sidedishesinfo>
</product>
"

    ''' <summary>
    ''' The id element is always left empty.
    ''' </summary>
    Public SIDEDISHES_NODE = "  <sidedish>
    <id></id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"

    ''' <summary>
    ''' Wrapped in an XML comment, so a parser ignores it. It shows the full product layout.
    ''' </summary>
    Public COMMENT_NODE As String =
    "<!-- 
    <product>
      <productid>@product_productid</productid>
      <number>@product_number</number>
      <name><![CDATA[@product_name]]></name>
      <price>@product_price</price>
      <categoryname><![CDATA[@product_categoryname]]></categoryname>
      <sidedishes>
        <sidedishid></sidedishid>
        <sidedishid></sidedishid>
      </sidedishes>
      <sidedishesinfo>
        <sidedish>
          <id></id>
          <name><![CDATA[@sidedish_name]]></name>
          <price>@sidedish_price</price>
        </sidedish>
      </sidedishesinfo>
    </product>
    -->"

End Module
