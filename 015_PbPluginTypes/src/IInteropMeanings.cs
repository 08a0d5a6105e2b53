using System.Linq;

namespace PbPluginTypes
{
    //defines interop interface.  client sends message as an integer, and processes the result.
    //the interop interface consists of string,int,float, and binary callback/invoke functions specific to the emitter.
    public enum IInteropMeanings
    {
        /// <summary>
        /// Values are implicit and run from 0, and both sides exchange them as integers. Inserting,
        /// removing or reordering a member shifts every later value, so append new meanings at the
        /// end. 0 is also what an unset meaning holds.
        /// </summary>
        meaningUnknown = 0, //meaningless
        meaningGetSignature, //returns agent's signature as binary file  - get_binary
        meaningSetSignature, //send agent's signature as binary file - set_binary
        meaningGetTextInput, //if agent is supposed to be a converter, this is how agent gets the source string - get_string
        meaningSetTextInput, //if agent has an editor, this is how text editor gets the target string - set_string
        meaningGetTextScrollDirection, //if agent has an editor, this is how the text scroll direction in the editor is sent - get_int
        meaningSetTextScrollDirection, //if agent has an editor, this is how the text scroll direction in the editor is determined at init - set_int
        /// <summary>
        /// Get and Set do not always come in the same order here (background colour is also Set
        /// first). Each position fixes a value, so SetCenterOnTexture must stay 7 and
        /// GetCenterOnTexture 8.
        /// </summary>
        meaningSetCenterOnTexture, //if agent has an editor, this is how animation will be centered in the texture or not - set_int
        meaningGetCenterOnTexture, //if agent has an editor, this is how animation centering is sent to the editor - get_int
        meaningSetBaseSpeed, //if agent has an editor, this is how the animation base speed is sent to the editor - set_double
        meaningGetBaseSpeed, //if agent has an editor, this is how the animation base speed is sent back to the editor - get_double
        meaningGetEditorMode, //if agent has to know how the fonts are being generated - get_int
        meaningSetEditorMode, //signals halo the editor and how the fonts are being generated - set_int
        meaningSetStreamDeleteDocuments, //if agent wants to delete Documents after streaming. - set_int
        meaningGetStreamStartModeToggle, //if agent wants to start streaming from toggle - get_int
        meaningSetStreamStartModeToggle, //if agent wants to start streaming from toggle - set_int
        meaningGetLoopOffset, //if agent has an editor, this is how the animation loop offset value is set - get_int
        meaningSetLoopOffset, //same - set_int
        meaningGetTextureColor, //if agent has to know what the texture color is - get_int
        meaningSetTextureColor, //signals halo the editor when the texture color changes - set_int
        meaningGetDefaultTextStyle, //if agent has a root text style - get string
        meaningSetDefaultTextStyle, //signals halo the editor when the root style changes - set_string
        meaningSetBackgroundColor, //same as texture but for background
        meaningGetBackgroundColor, //same as texture but for background
        meaningSetEditorStyles, //if agent needs all styles, this is how text editor communicates the declared styles view - set_string
        meaningGetEditorStyles, //if agent needs all styles, this is how halo app asks the text editor for the declared styles view - get_string
        meaningSetEditorStylesFont, //if the font of the styles view changes
        meaningGetEditorStylesFont, //if the font of the styles view changes
        meaningTriggerPropertyTransfer, //triggers a transfer of properties from one plugin window to the next
        /// <summary>
        /// Value 29. PbPluginHost.LogMessage sends it with ids 0 and 0.
        /// </summary>
        meaningLogMessage, //get/set messages in a standard way between host and plugin.
        meaningSetFocus, //set the focus to the wpfrichtextedit component, so that the user can type after closing dialogs
        meaningClear, //if agent has an editor in commit mode, this is how it clears the committed texts: 0 all, 1 pending - set_int
    };
}
