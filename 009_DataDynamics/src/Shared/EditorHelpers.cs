/*
 * Turns a UiStyles list into nodes for a style hierarchy view, either as one flat level or as a
 * tree built from each style's BaseStyle. StyleTreeHierarchy keeps a growable array of root
 * StyleTreeNodes, and the roots are also chained through their sibling links. Children hang off
 * FirstChild and are linked to each other as siblings. Rebuild must run before RootNodes, Children
 * or FindNode return anything. Both hierarchies hand callers new HierarchyNode wrappers with a
 * null text and only a style, while Nodes exposes the raw root array.
 */
using System;
using System.Collections;
using DataDynamics.InternalClasses;

namespace DataDynamics.Shared
{
    /// <summary>
    /// Every style in the list is a root, and Children returns null rather than an empty collection
    /// for any parent, so no node here has children.
    /// </summary>
    internal class SingleStyleHierarchy : IuiStyleHierarchy
	{
		/// <summary>
		/// RootNodes reads this list on every call and caches nothing, so a list assigned through
		/// Styles shows up on the next read.
		/// </summary>
		UiStyles styles;

        public SingleStyleHierarchy(UiStyles styles)
		{
            this.styles = styles;
		}

		public UiStyles Styles
		{
			get{ return styles; }
			set{ styles = value; }
		}

        #region IuiStyleHierarchy Members

        /// <summary>
        /// Builds a new list on each get, with one HierarchyNode per style in index order; a null
        /// styles list gives an empty list, not null.
        /// </summary>
        public System.Collections.ICollection RootNodes
        {
            get
            {
                ArrayList rootnodes = new ArrayList(); 

                if(styles != null)
                {				
                    int count = styles.Count;					
					
                    for (int i=0; i<count; i++)	
                    {
                        rootnodes.Add(new HierarchyNode(null, styles[i]));
                    }
                }
                return rootnodes;
            }
        }

        public ICollection Children(IuiStyleHierarchyNode parent)
        {
            return null;
        }

        #endregion
    }

	// Styles may be stored in a tree structure. Every style except a root one has a base style. This class provides a tree
	// structure that contains styles along with their base styles.
	internal class StyleTreeHierarchy : IuiStyleHierarchy
	{
        public StyleTreeHierarchy()
		{
            styleWeightNodes = null;
            styleWeightNodesCount = 0;
		}
		
        #region IuiStyleHierarchy Members

        /// <summary>
        /// Wraps the style of each non-null slot in a new HierarchyNode, scanning the array's full
        /// length because slots past the used count are null; before Rebuild or after Clear the
        /// array is null and an empty list comes back.
        /// </summary>
        public ICollection RootNodes
        {
            get
            {
                ArrayList rootNodes = new ArrayList(); 

                if(styleWeightNodes != null)
                {
                    int count = styleWeightNodes.Length;
                    for(int i = 0; i < count; i++)
                    {
                        StyleTreeNode treeNode = styleWeightNodes[i];
                        if (treeNode != null)
                        {
                            rootNodes.Add(new HierarchyNode(null, treeNode.Style));
                        }
                    }
                }
                return rootNodes;
            }
        }

        /// <summary>
        /// Finds the tree node holding parent.Style with FindNode, then walks its
        /// FirstChild/NextSibling chain in insertion order, wrapping each child's style. A null
        /// parent, a style not in the tree or a node without children all return the shared
        /// emptyCollection instead of a new list.
        /// </summary>
        public ICollection Children(IuiStyleHierarchyNode parent)
        {
            ICollection stylesCollection = emptyCollection;
            
            if (parent != null)
            {
                StyleTreeNode parentTreeNode = FindNode(parent.Style);
                if (parentTreeNode != null)
                {
                    StyleTreeNode childNode = parentTreeNode.FirstChild;
                    if (childNode != null)
                    {
                        ArrayList nodeChildren = new ArrayList();
                        
                        while(childNode != null)
                        {                            
                            nodeChildren.Add(new HierarchyNode(null, childNode.Style));
                            childNode = childNode.NextSibling;
                        }
                        stylesCollection = nodeChildren;
                    }
                }
            }
            return stylesCollection;
        }

        #endregion

        // Return the array of tree nodes
        public StyleTreeNode[] Nodes
        {
            // After Rebuild with at least one style, the array has no null slots and its length
            // equals the number of roots; after Clear or an empty Rebuild it is null.
            get { return styleWeightNodes; }
        }
        #region Consructs tree for styles list

        // Construct tree from styles list
        public void Rebuild(UiStyles styles)
        {
            // Clearing first keeps nodes from an earlier list out of the new tree; a null or empty
            // list leaves the root array null.
            Clear();
            if (styles == null || styles.Count == 0)
            {
                return;
            }

            // First pass: a style goes under its base style's node if that node is already in the
            // tree, otherwise it becomes a root, so a style listed before its base starts out as a
            // root.
            int count = styles.Count; 
            for (int i=0; i<count; i++)	
            {
                AddStyleWeightTreeNode(styles[i]);
            }

            // insert root nodes whose base styles are in the tree into the corresponding parent nodes
            bool recreateChildsTreeNodes = true;
            // Passes repeat until one moves nothing. Each moved root is unlinked from the root
            // sibling chain, its slot is nulled and it is appended as the last child of its base's
            // node. Example: for the list [B (base A), A], the first pass makes B slot 0 and A
            // slot 1 as linked siblings. Here B finds A's node and is detached, so
            // A.PreviousSibling becomes null, slot 0 is nulled and B becomes A's first child. The
            // next pass moves nothing.
            while(recreateChildsTreeNodes)
            {
                recreateChildsTreeNodes = false;
                // Loops over the whole capacity rather than the used count; the unfilled tail and
                // slots nulled earlier are skipped by the null check below.
                int StyleWeightTreeCount = weightTreeRootsCount;
                for(int i = 0; i < StyleWeightTreeCount; i++)
                {
                    StyleTreeNode currentNode = styleWeightNodes[i];
                    if (currentNode != null && currentNode.Style != null && currentNode.Style.BaseStyle != null)
                    {
                        // FindNode still scans styleWeightNodesCount slots, which is unchanged
                        // during these passes, and it passes over nulled slots because
                        // FindNodeAtStyle returns null for a null root.
                        StyleTreeNode parentNode = FindNode(currentNode.Style.BaseStyle);
                        if (parentNode != null)
                        {
                            if (currentNode.PreviousSibling != null)
                            {
                                currentNode.PreviousSibling.NextSibling = currentNode.NextSibling;
                            }
                            if (currentNode.NextSibling != null)
                            {
                                currentNode.NextSibling.PreviousSibling = currentNode.PreviousSibling;
                            }
                            currentNode.PreviousSibling = null;
                            currentNode.NextSibling = null;
                            styleWeightNodes[i] = null;
                            recreateChildsTreeNodes = true;
                            InsertChildStyleWeightNode(parentNode, currentNode);
                        }
                    }
                }
            }

            // remove all nulls from styleWeightNodes
            int nonNullsCount = 0;
            // Counts the survivors across the full capacity, since moved roots left nulls and the
            // tail past the used count was never filled.
            int nodesCount = weightTreeRootsCount;
            for (int i = 0; i < nodesCount; i++)
            {
                if (styleWeightNodes[i] != null)
                {
                    ++nonNullsCount;
                }
            }
            
            // Compress array by removing the null items.
            if (nonNullsCount < nodesCount)
            {
                // Survivors are copied in slot order, so the roots keep the order of the original
                // list, and the used count ends equal to the new length. Example: capacity 4
                // holding [null, A, null, null] becomes a one-slot array [A] with a count of 1.
                StyleTreeNode[] compressedItemTreeNodes = new StyleTreeNode[nonNullsCount];
                int compressedNodesCount = 0;
                for (int currentNodeIndex = 0; currentNodeIndex < nodesCount; currentNodeIndex++)
                {
                    if (compressedNodesCount < nonNullsCount && styleWeightNodes[currentNodeIndex] != null)
                    {
                        compressedItemTreeNodes[compressedNodesCount] = styleWeightNodes[currentNodeIndex];
                        styleWeightNodes[currentNodeIndex] = null;
                        ++compressedNodesCount;
                        styleWeightNodesCount = compressedNodesCount;
                    }
                }
                
                // Reassign the compressed array 
                styleWeightNodes = compressedItemTreeNodes;
            }
        }

        // delete all tree nodes
        public void Clear()
        {
            // Visits every slot up to capacity; null slots go to destroyUiStyleTreeNode, which
            // ignores them.
            if(styleWeightNodes != null)
            {
                int count = weightTreeRootsCount; 
                for (int i=0; i<count; i++)	
                {
                    destroyUiStyleTreeNode(styleWeightNodes[i]);
                    styleWeightNodes[i] = null;
                }
            }
            styleWeightNodes = null;
            styleWeightNodesCount = 0;
        }

        // search the tree for the node holding the specified style
        public StyleTreeNode FindNode(UiStyle parentStyle)
        {
            // Depth-first search of each root's subtree in slot order that stops at the first node
            // whose style matches by ==. A null style returns null at once, which is why a style
            // with no BaseStyle always becomes a root.
            StyleTreeNode parentTreeNode = null;
            if (parentStyle != null)
            {
                int StyleWeightTreeCount = styleWeightNodesCount;
                for (int i = 0; i < StyleWeightTreeCount && parentTreeNode == null; i++)
                {
                    parentTreeNode = FindNodeAtStyle(styleWeightNodes[i], parentStyle);
                }
            }
            return parentTreeNode;
        }
        #endregion

        #region Helper routines to build tree of styles
		
        // search specified style throw the subtree, root is node
        private StyleTreeNode FindNodeAtStyle(StyleTreeNode root, UiStyle parentStyle)
        {
            // Checks the node itself before its children and searches a child's whole subtree
            // before its next sibling, so if a style occurs twice the first one in preorder wins.
            StyleTreeNode resultNode = null;

            // if root for search is null or style in root node is null
            // return a null
            if (root != null && parentStyle != null)
            {
                // if node style == style we are search for
                // return root node
                if (root.Style == parentStyle)
                {
                    resultNode = root;
                }
                else
                {
                    // search style throught the children
                    StyleTreeNode childNode = root.FirstChild;
                    while(childNode != null && resultNode == null)
                    {
                        resultNode = FindNodeAtStyle(childNode, parentStyle);
                        childNode = childNode.NextSibling;
                    }
                }
            }
            return resultNode;
        }
         
        // destroy a node and all children recursive
        private void destroyUiStyleTreeNode(StyleTreeNode root)
        {
            if(root != null)
            {
                StyleTreeNode childNode = root.FirstChild;
                while(childNode != null)
                {
                    // The next sibling is read before recursing, because destroyTreeOnlyNode
                    // clears the child's NextSibling and the walk would otherwise stop after the
                    // first child.
                    StyleTreeNode nextNode = childNode.NextSibling;
                    destroyUiStyleTreeNode(childNode);
                    childNode = nextNode;
                }
                // Post-order: children are torn down while this node's FirstChild is still set,
                // and the node itself is cleared last.
                destroyTreeOnlyNode(root);
            }
        }

        // destroy tree node only, without children
        private void destroyTreeOnlyNode(StyleTreeNode node)
        {
            // Drops every reference the node holds, so a discarded node keeps no style or
            // neighbours alive.
            node.Style = null;
            node.Parent = null;
            node.FirstChild = null;
            node.NextSibling = null;
            node.PreviousSibling = null;
        }

        // insert the style under the node of its base style, or as a root when that node is not found
        private void AddStyleWeightTreeNode(UiStyle style)
        {
            if (style != null)
            {
                // try to insert a style into the tree
                UiStyle parentStyle = style.BaseStyle;
                
                // A null BaseStyle makes FindNode return null, so that style goes to the root
                // array; a base style that is not added yet has the same result, and Rebuild's
                // later passes move the style under it.
                StyleTreeNode branchParentNode = FindNode(parentStyle);
                if (branchParentNode != null)
                {
                    insertChildTreeNode(branchParentNode, style);
                }
                else
                {
                    // no node for the base style, so the style is placed in root array
                    insertRootWeightTreeItemNode(style);
                }
            }
        }

        // Insert a root node
        private void insertRootWeightTreeItemNode(UiStyle style)
        {
            // The root array is allocated lazily, with four slots, when the first root is added.
            if (styleWeightNodes == null)
            {
                styleWeightNodes = new StyleTreeNode[defaultWeightTreeRootsCount];
            }

            // A full array doubles its capacity: with four of four slots used it grows to eight,
            // and the new root goes in slot 4.
            if (styleWeightNodesCount >= weightTreeRootsCount)
            {
                increaseWeightTreeRootsCount(weightTreeRootsCount*2);
            }
            
            // Throws OutOfMemoryException if growing still left no free slot.
            if (styleWeightNodesCount >= weightTreeRootsCount)
            {
                throw new System.OutOfMemoryException();
            }
            StyleTreeNode newRootNode = new StyleTreeNode();
            newRootNode.Style = style;
            // Roots are chained as well: the new root is linked after the root in the previous
            // slot, so slot order and the sibling chain agree until Rebuild unlinks moved roots.
            if (styleWeightNodesCount > 0)
            {
                newRootNode.PreviousSibling = styleWeightNodes[styleWeightNodesCount-1];
                newRootNode.PreviousSibling.NextSibling = newRootNode;
            }
            else
            {
                newRootNode.PreviousSibling = null;
            }			
            styleWeightNodes[styleWeightNodesCount] = newRootNode;
            styleWeightNodesCount++;
        }

        // Increase count of roots in the tree
        private void increaseWeightTreeRootsCount(int newCount)
        {
            // Only grows: a newCount no larger than the current capacity leaves the array as it
            // is. Existing roots keep their slot indices in the new array, and the old slots are
            // nulled.
            if(newCount > weightTreeRootsCount)
            {
                StyleTreeNode[] newroots = new StyleTreeNode[newCount];
                styleWeightNodes.CopyTo(newroots, 0);
                for(int i = 0; i < weightTreeRootsCount; i++)
                {
                    styleWeightNodes[i] = null;
                }
                styleWeightNodes = newroots; // replace array of root with new bigger array
            }
        }

        // Insert node and a given node into parent node tree
        private void insertChildTreeNode(StyleTreeNode parentNode, UiStyle style)
        {
            if (parentNode != null)
            {
                StyleTreeNode newNode = new StyleTreeNode();
                newNode.Style = style;
                InsertChildStyleWeightNode(parentNode, newNode);
            }
        }

        // insert specified tree node inside of parent node
        private void InsertChildStyleWeightNode(StyleTreeNode parentNode, StyleTreeNode newNode)
        {
            if (parentNode != null)
            {
                // The node becomes the last child of parentNode, so children keep insertion order;
                // both of its sibling links are overwritten, so it must already be detached from
                // any other chain.
                newNode.Parent = parentNode;
                StyleTreeNode prevSibling = GetLastChildNode(parentNode);
                if (prevSibling == null)
                {
                    parentNode.FirstChild = newNode;
                    newNode.PreviousSibling = null;
                    newNode.NextSibling = null;
                }
                else
                {
                    prevSibling.NextSibling = newNode;
                    newNode.PreviousSibling = prevSibling;
                    newNode.NextSibling = null;
                }
            }
        }

        // search the last child node if it exists and return it or return a null
        private StyleTreeNode GetLastChildNode(StyleTreeNode parent)
        {
            // Walks the sibling chain from FirstChild to the node with no NextSibling, so each
            // child insert scans the existing children; returns null when there are none.
            StyleTreeNode result = null;			
            if (parent != null && parent.FirstChild != null)
            {
                StyleTreeNode currentChildNode = parent.FirstChild;
                while (result == null)
                {
                    StyleTreeNode nextChildNode = currentChildNode.NextSibling;
                    if (nextChildNode == null)
                    {
                        result = currentChildNode;
                    }
                    currentChildNode = nextChildNode;
                }
            }
            return result;
        }
        #endregion Helper routines to build tree of styles

        #region Attributes
        // Tree roots count
        private int weightTreeRootsCount { get { return styleWeightNodes.GetUpperBound(0) + 1;} }
        #endregion

        #region Consts and Attributes
        // default count of root nodes
		private const int defaultWeightTreeRootsCount = 4;
		// -------------------------------------------
		// Root array
		// -------------------------------------------
		private StyleTreeNode[] styleWeightNodes;
		// -------------------------------------------
		// Roots count
		// -------------------------------------------
		private int styleWeightNodesCount;
		/// <summary>
		/// This one list instance is returned by Children for every empty result, so all callers
		/// share it.
		/// </summary>
		private ArrayList emptyCollection = new ArrayList();
        #endregion
	}

	// Styles hierarchy node
	internal class StyleTreeNode
	{
		#region Attributes
		// Style
		private UiStyle style;
		// parent node
		private StyleTreeNode parentNode;
		// First child node
		private StyleTreeNode childNode;
		// Next synbling nodes
		private StyleTreeNode nextSiblingNode;
		// Prev synbling nodes
		private StyleTreeNode prevSiblingNode;
		#endregion
		public StyleTreeNode()
		{
		}
		#region Properties
		// -------------------------------------------------
		// Get or set style stored in this node
		// -------------------------------------------------
		public UiStyle Style
		{
			get{ return style; }
			set{ style = value; }
		}
		// -------------------------------------------------
		// Gets or sets parent tree node
		// -------------------------------------------------
		public StyleTreeNode Parent
		{
			get { return parentNode; }
			set { parentNode = value; }
		}
		// -------------------------------------------------
		// Gets or sets first child tree node
		// -------------------------------------------------
		public StyleTreeNode FirstChild
		{
			get { return childNode; }
			set { childNode = value; }
		}
		// -------------------------------------------------
		// Gets or sets next tree node
		// -------------------------------------------------
		public StyleTreeNode NextSibling
		{
			get { return nextSiblingNode; }
			set { nextSiblingNode = value; }
		}
		// -------------------------------------------------
		// Gets or sets previous tree node
		// -------------------------------------------------
		public StyleTreeNode PreviousSibling
		{
			get { return prevSiblingNode; }
			set { prevSiblingNode = value; }
		}
		#endregion
	}

	// Styles tree node
    internal class HierarchyNode : IuiStyleHierarchyNode
	{
		#region Attributes
		private DataDynamics.InternalClasses.NodeBehaviors behaviors;
        private string nodeText;
		private UiStyle nodeStyle;
        #endregion

		public HierarchyNode()
		{
            // Both constructors start every node with CanDelete, CanCopy and CanAddChild; the
            // parameterless one leaves Text and Style null.
            behaviors = NodeBehaviors.CanDelete | NodeBehaviors.CanCopy | NodeBehaviors.CanAddChild;
		}
        public HierarchyNode(string text, UiStyle style)
		{
            nodeText = text;
            nodeStyle = style;
            behaviors = NodeBehaviors.CanDelete | NodeBehaviors.CanCopy | NodeBehaviors.CanAddChild;
        }

        #region IuiStyleHierarchyNode Members

        public string Text
        {
            get { return nodeText; }
            set { nodeText = value; }
        }

        public UiStyle Style
        {
            get{ return nodeStyle; }
            set{ nodeStyle = value; }
        }

        public NodeBehaviors Behaviors 
        {
            get{ return behaviors; }
            set{ behaviors = value; }
        }

        /// <summary>
        /// The interface exposes the flags read-only as Behavior; they can only be changed through
        /// the class's Behaviors setter.
        /// </summary>
        NodeBehaviors IuiStyleHierarchyNode.Behavior
        {
            get{ return behaviors; }
        }

        #endregion
    }
}
