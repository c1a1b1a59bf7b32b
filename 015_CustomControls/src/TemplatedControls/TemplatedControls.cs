using System;
using System.Web;
using System.Web.UI;

namespace CustomControls.TemplatedControls {

  /* 
   *  Simple example demonstrates templating. 
   *  
   *  Simple example of a control that accepts a message property and
   *  a template style child and displays the message between
   *  the <h3>...</h3> tags.
   */

  [ParseChildren(true)]
  public class TemplatedControl1 : Control, INamingContainer {
    private ITemplate myTemplate = null;
    private string message = null;

    // CreateChildControls()
    //
    // Create a new object from the
    // TemplateItem class which has the message assigned as a property.  That
    // class serves as the message container.  The template is instantiated 
    // in the message container, causing the inline content of this control
    // to be assigned as a (child) control of the message container. 
    // The message container is also added as a child control of the
    // current control.
    protected override void CreateChildControls() {
      // clear out controls so we can rebuild them
      Controls.Clear();
      // The message is copied into the container here, so later changes to Message show only after
      // the children are rebuilt.
      TemplateItem item = new TemplateItem(message); 
      // MyTemplate must be set before child controls are built, since InstantiateIn is called on
      // it without a check.
      myTemplate.InstantiateIn(item);
      item.DataBind();
      Controls.Add(item);
    }

    // <MyTemplate>
    //
    // Exposes the template as a property.  When MyTemplate content
    // is parsed, the parser calls the control's get_MyTemplate()
    // member.  If get_MyTemplate() returns null, the stuff
    // between the MyTemplate tags gets assigned as a child
    // control--this is the default behavior.  When we return
    // a valid template class instance from the member, the
    // content is not assigned as a child control (that's why
    // we don't see it when we browse the control from a normal
    // ASP.NET page). Instead the template is used later.  It
    // will create the TemplateItem class and assign the inline
    // control as a child of it.  The TemplateItem class serves
    // as a container, the equivalent of a non-templated control's
    // stuff placed on the page and accessible to it.
    [TemplateContainerAttribute(typeof(TemplateItem))]
    public ITemplate MyTemplate {
      get { return myTemplate; }
      set { myTemplate = value; }
    }

    // Message
    //
    // Just publishes the Message <h3>...</h3> message.  When message is set
    // (via property tag) and CreateChildControls() is invoked, the
    // message gets passed down to the TemplateItem container.
    public string Message {
      get { return message; }
      set { message = value; }
    }

    public class TemplateItem : Control, INamingContainer {
      private string message = null;

      public TemplateItem(string msg) {
        message = msg;
      }

      // Message
      //
      // Just a straight passthrough for the message property.
      public string Message {
        get { return message; }
        set { message = value; }
      }
    }
  }

  /* 
   *  Example demonstrates a better and more flexible form of templating. 
   *  
   *  Example of a control that accepts itemCount and alternatingTemplate
   *  and itemTemplate properties and renders the stuff in the templates
   *  based on whether or not the number yields an odd or even row 
   *  (defaulting to even for control testing).  
   *  
   *  There's a container class just like the simple templated control, but
   *  the index of the row is passed down to it as well, along with the inner
   *  stuff.
   *  
   *  This allows for better control and better flexibility.
   */

  [ParseChildren(true)]
  public class TemplatedControl2 : Control, INamingContainer {
    private ITemplate itemTemplate = null;
    private ITemplate alternatingTemplate = null;
    private string message = null;
    private int itemCount = 0;

    protected override void CreateChildControls() {
      // clear out controls so we can rebuild them
      Controls.Clear();

      TemplateItem item;
      // Rows are numbered from 1, so Index runs 1..ItemCount. A count of zero or less adds no
      // rows, and ItemTemplate is then never touched.
      for (int index=1;index<=itemCount;index++) {
        item = new TemplateItem(message, index);  // create new item container
        // Odd rows (1, 3, 5…) always use ItemTemplate. Even rows use AlternatingTemplate only when
        // it is set. With ItemCount 4 the rows are item, alternate, item, alternate; without an
        // alternate all four use ItemTemplate.
        if (index%2 == 1 || alternatingTemplate == null)
          itemTemplate.InstantiateIn(item); // invoke odd row template (defaults to item template)
        else
          alternatingTemplate.InstantiateIn(item); // invoke even row template
        // This runs after InstantiateIn so the template's binding expressions exist and resolve
        // against this row's Message and Index.
        item.DataBind(); // prepare control
        Controls.Add(item); // put it on the page
      }
    }

    /// <summary>
    /// This types the template's Container as this TemplateItem, so bindings can read
    /// Container.Index and Container.Message.
    /// </summary>
    [TemplateContainerAttribute(typeof(TemplateItem))]
    public ITemplate ItemTemplate {
      get { return itemTemplate; }
      set { itemTemplate = value; }
    }

    [TemplateContainerAttribute(typeof(TemplateItem))]
    public ITemplate AlternatingTemplate {
      get { return alternatingTemplate; }
      set { alternatingTemplate = value; }
    }

    public string Message {
      get { return message; }
      set { message = value; }
    }

    public int ItemCount {
      get { return itemCount; }
      set { itemCount = value; }
    }

    /// <summary>
    /// Being a naming container keeps IDs inside each repeated row distinct from the same IDs in
    /// other rows.
    /// </summary>
    public class TemplateItem : Control, INamingContainer {
      private int index;
      private string message=null;

      public TemplateItem(string msg, int idx) {
        message = msg;
        index = idx;
      }

      public string Message {
        get { return message; }
        set { message = value; }
      }

      public int Index {
        get { return index; }
        set { index = value; }
      }
    }

  }
}
