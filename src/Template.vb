Module Template
  ''' <summary>
  ''' Name and category sit in CDATA, so they need no escaping unless their text contains "]]&gt;".
  ''' </summary>
  Public DEFAULT_PRODUCT_NODE As String = "<product>
<productid>@product_productid</productid>
<number>@product_number</number>
<name><![CDATA[@product_name]]></name>
<price>@product_price</price>
<categoryname><![CDATA[@product_categoryname]]></categoryname>
</product>
"

  Public DEFAULT_PRODUCT_NODE_WITH_SIDEDISHES As String = "<product>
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
  Public SIDEDISHES_NODE As String = "  <sidedish>
    <id></id>
    <name><![CDATA[@sidedish_name]]></name>
    <price>@sidedish_price</price>
  </sidedish>"


  ''' <summary>
  ''' Inside an XML comment, this full layout is ignored by any XML parser.
  ''' </summary>
  Public COMMENT_NODE As String = "<!-- 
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
